''' <summary>
''' The fields a tag reader fills from a file's tag.
''' </summary>
Public Class MusicTag
    Public Album As String
    Public Artist As String
    Public Comment As String
    Public Genre As String
    Public Title As String
    Public Duration As Integer
    Public Track As Integer
    Public Year As Integer
End Class
