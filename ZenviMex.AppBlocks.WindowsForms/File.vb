''' <summary>
''' Path helpers. Both keep a trailing separator, so callers append a file name or folder directly.
''' </summary>
Public Class File

    ''' <summary>
    ''' The folder part of a file path with its trailing separator: "C:\k\MP3GToolz.exe" gives "C:\k\".
    ''' </summary>
    Public Function GetPath(ByVal path As String) As String
        Return path.Substring(0, path.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
    End Function

    ''' <summary>
    ''' The path with a trailing separator, added only when it has none.
    ''' </summary>
    Public Function FixPath(ByVal path As String) As String
        If path.EndsWith("\") OrElse path.EndsWith("/") Then Return path
        Return path & IO.Path.DirectorySeparatorChar
    End Function

End Class
