Imports Xunit

''' <summary>
''' Checks that a SortedDictionary ordered by KeyManager works as a heap of vertices, with Values
''' listed by cost and near-equal costs ordered by Id.
''' </summary>
Public Class HeapTests
    <Fact>
    Public Sub OrdersByCostThenIdAndRemovesByIdAndCost()
        Dim Heap As New SortedDictionary(Of Key, Vertex)(New KeyManager)
        Dim Far As New Vertex(0, 0, 0, 0)
        Dim LowerId As New Vertex(1, 1, 0, 0)
        Dim HigherId As New Vertex(2, 2, 0, 0)
        Heap.Add(New Key(0, 5), Far)
        Heap.Add(New Key(2, 1), HigherId)
        ' Within 0.000001 of cost 1, so the lower Id goes first despite the higher cost.
        Heap.Add(New Key(1, 1.0000001), LowerId)
        Assert.Equal(New Vertex() {LowerId, HigherId, Far}, Heap.Values)

        ' The entry is removed with a newly built Key holding the same Id and cost, not the
        ' instance that was added.
        Assert.True(Heap.Remove(New Key(1, 1.0000001)))
        Assert.Equal(New Vertex() {HigherId, Far}, Heap.Values)
    End Sub
End Class
