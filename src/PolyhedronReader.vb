''' <summary>
''' Reads a Wavefront-style polyhedron file one line at a time.
''' </summary>
Public Class PolyhedronReader
    Private Reader As IO.StreamReader

    Public Sub New(ByVal FilePath As String)
        Reader = New IO.StreamReader(FilePath)
    End Sub

    ''' <summary>
    ''' Returns False at the end of the file. Otherwise Tag is the line's first word (empty for a
    ''' blank line); for "v" Value is a Double() of the coordinates, for "f" an Integer() of the
    ''' vertex indices, each read before its first slash: "f 1/4 2/5 3/6" gives 1, 2, 3.
    ''' </summary>
    Public Function ReadLine(ByRef Tag As String, ByRef Value As Object) As Boolean
        Dim Line As String = Reader.ReadLine()
        If Line Is Nothing Then
            Return False
        End If
        Dim Words() As String = Line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        Tag = If(Words.Length = 0, "", Words(0))
        Value = Nothing
        ' Numbers are read in the invariant culture, so "0.5" means the same on every machine.
        Select Case Tag
            Case "v"
                Value = Words.Skip(1).Select(Function(Word) Double.Parse(Word, Globalization.CultureInfo.InvariantCulture)).ToArray()
            Case "f"
                Value = Words.Skip(1).Select(Function(Word) Integer.Parse(Word.Split("/"c)(0), Globalization.CultureInfo.InvariantCulture)).ToArray()
        End Select
        Return True
    End Function

    Public Sub Close()
        Reader.Close()
    End Sub
End Class
