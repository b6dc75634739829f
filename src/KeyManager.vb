''' <summary>
''' Adapts Key.CompareTo to IComparer(Of Key) for sorting and sorted collections.
''' </summary>
Public Class KeyManager
    Implements IComparer(Of Key)

    Public Function Compare(ByVal x As Key, ByVal y As Key) As Integer Implements IComparer(Of Key).Compare
        Return x.CompareTo(y)
    End Function
End Class
