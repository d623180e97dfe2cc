''' <summary>
''' Holds one layer's public state: panels, sizes, a ten-slot block-name array (indices 0 to 9),
''' number, base name and material; testwrite overwrites the file at _basename with the given text.
''' </summary>
Public Class Layer
    Public _mylist As New List(Of Panel)
    Public _colors As Integer
    Public _blocks(9) As String
    Public _bwidth As Integer
    Public _bheight As Integer
    Public _layernumber As Integer
    Public _basename As String
    Public _currentmaterial As String
    Public Sub testwrite(ByVal text As String)
        Dim filewrite As New System.IO.StreamWriter(_basename)
        filewrite.Write(text)
        filewrite.Close()
    End Sub
End Class
