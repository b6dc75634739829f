Imports Xunit

''' <summary>
''' Writes a small OBJ-style file to a temporary path and reads it back line by line while the
''' current culture is German, where the comma is the decimal separator, so "0.5" and "1.25" parse
''' correctly only if the reader ignores the culture. The Finally block closes the reader, restores
''' the previous culture and deletes the file.
''' </summary>
Public Class PolyhedronReaderTests
    <Fact>
    Public Sub ReadsVerticesFacesAndOtherLinesInAnyCulture()
        Dim FilePath As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(FilePath, "# comment" & vbLf & "v 0.5 1.25 2" & vbLf & vbLf & "f 1 2 3" & vbLf & "f 1/4/7 2/5/8 3/6/9 4" & vbLf)
        Dim Culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Dim FileReader As New PolyhedronReader(FilePath)
        Dim tag As String = Nothing
        Dim value As Object = Nothing
        Try
            Assert.True(FileReader.ReadLine(tag, value))
            Assert.Equal("#", tag)
            Assert.True(FileReader.ReadLine(tag, value))
            Assert.Equal("v", tag)
            Assert.Equal(New Double() {0.5, 1.25, 2}, value)
            Assert.True(FileReader.ReadLine(tag, value))
            Assert.Equal("", tag)
            Assert.True(FileReader.ReadLine(tag, value))
            Assert.Equal("f", tag)
            Assert.Equal(New Integer() {1, 2, 3}, value)
            Assert.True(FileReader.ReadLine(tag, value))
            ' Words with slashes and the plain 4 can mix on one face line; each yields one index.
            Assert.Equal(New Integer() {1, 2, 3, 4}, value)
            Assert.False(FileReader.ReadLine(tag, value))
        Finally
            ' Closing first releases the file so the Delete below can succeed.
            FileReader.Close()
            Globalization.CultureInfo.CurrentCulture = Culture
            IO.File.Delete(FilePath)
        End Try
    End Sub
End Class
