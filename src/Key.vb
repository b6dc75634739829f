''' <summary>
''' Orders items by cost, treating costs within 0.000001 as equal and then breaking ties by Id, so
''' distinct Ids never compare equal.
''' </summary>
Public Class Key
    Private Id As Integer
    Private Cost As Double
    Public Sub New(ByVal Id As Integer, ByVal Cost As Double)
        Me.Id = Id
        Me.Cost = Cost
    End Sub
    Function CompareTo(ByRef Other As Key) As Integer
        Dim Difference As Double = Cost - Other.Cost
        If 0.000001 < Difference Then
            Return 1
        ElseIf Difference < -0.000001 Then
            Return -1
        Else
            Return Id - Other.Id
        End If
    End Function
End Class
