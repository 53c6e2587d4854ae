''' <summary>
''' Finds the files matching FileSpec under InitialFolder (or InitialFolder itself when it is a file).
''' Search runs on the caller's thread and reports each folder and then completion to the handler
''' before it returns: callers spin on a flag the handler clears and their handler touches controls.
''' Results of one folder come together in name order, then its subfolders in name order.
''' </summary>
Public Class FileSearch

    Public Delegate Sub SearchHandler(ByVal currentFolder As String, ByVal foundCount As Integer, ByVal isComplete As Boolean)

    Private _Handler As SearchHandler

    Public Property FileSpec As String = "*.*"
    Public Property InitialFolder As String = ""
    Public Property RecurseFolders As Boolean = False
    Public Property SearchResults As New List(Of IO.FileInfo)

    Public Sub New(ByVal handler As SearchHandler)
        _Handler = handler
    End Sub

    Public Sub Search()
        SearchResults = New List(Of IO.FileInfo)
        If IO.File.Exists(InitialFolder) Then
            Dim fi As New IO.FileInfo(InitialFolder)
            If Fits(fi) Then SearchResults.Add(fi)
        ElseIf IO.Directory.Exists(InitialFolder) Then
            SearchFolder(New IO.DirectoryInfo(InitialFolder))
        End If
        _Handler(InitialFolder, SearchResults.Count, True)
    End Sub

    Private Sub SearchFolder(ByVal folder As IO.DirectoryInfo)
        _Handler(folder.FullName, SearchResults.Count, False)
        Dim files As IO.FileInfo() = folder.GetFiles()
        Array.Sort(files, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
        For Each fi As IO.FileInfo In files
            If Fits(fi) Then SearchResults.Add(fi)
        Next
        If Not RecurseFolders Then Exit Sub
        Dim folders As IO.DirectoryInfo() = folder.GetDirectories()
        Array.Sort(folders, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
        For Each d As IO.DirectoryInfo In folders
            SearchFolder(d)
        Next
    End Sub

    ''' <summary>
    ''' "*.*" takes every file; otherwise the extension of FileSpec must match, ignoring case.
    ''' </summary>
    Private Function Fits(ByVal fi As IO.FileInfo) As Boolean
        Dim ext As String = IO.Path.GetExtension(FileSpec)
        Return ext = ".*" OrElse String.Equals(fi.Extension, ext, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
