Imports Xunit

''' <summary>
''' Checks that vertices compare by coordinates and ignore Id, that equal neighbors are skipped, and
''' that ToString shows Id plus one with an asterisk until IsOriginal is set.
''' </summary>
Public Class VertexTests
    <Fact>
    Public Sub EqualsByCoordinatesAndSkipsEqualNeighbors()
        Dim Corner As New Vertex(0, 1, 2, 3)
        Dim Twin As New Vertex(7, 1, 2, 3)
        Dim Other As New Vertex(8, 1, 2, 4)
        Assert.True(Corner = Twin)
        Assert.True(Corner <> Other)

        Dim Center As New Vertex(9, 0, 0, 0)
        Center.AddNeighborSet(Corner)
        Center.AddNeighborSet(Twin)
        Center.AddNeighborSet(Other)
        ' Twin has Corner's coordinates, so only Corner and Other are kept.
        Assert.Equal(2, Center.Neighbors.Count)
    End Sub

    <Fact>
    Public Sub MeasuresDistanceAndNumbersFromOne()
        Dim Origin As New Vertex(0, 0, 0, 0)
        ' A 3-4-5 right triangle gives a distance of exactly 5.
        Assert.Equal(5, Vertex.EuclideanDistance(Origin, New Vertex(1, 3, 4, 0)))

        Dim Steiner As New Vertex(0, 1, 2, 3)
        Assert.Equal("1* (1, 2, 3)", Steiner.ToString)
        Steiner.IsOriginal = True
        Assert.Equal("1 (1, 2, 3)", Steiner.ToString)
    End Sub
End Class
