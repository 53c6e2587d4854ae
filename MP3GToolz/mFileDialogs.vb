' Wraps the open-file, save-file and folder-browser dialogs. Each call sets up a new dialog, shows
' it modally over the given form, disposes it and returns the chosen path as a string. An empty
' string means the user did not confirm with OK, so callers test for "" rather than for a dialog
' result.
Option Strict On
Option Explicit On
Module mFileDialogs

    Public Function ShowOpenDialog(ByVal initialPath As String, ByVal filter As String, ByVal filterIndex As Integer, ByVal frm As Form) As String
        Dim lngResult As DialogResult = DialogResult.Retry
        Dim sResult As String = ""
        ' FileDialog counts filter entries from 1, so the filter "Text|*.txt|All|*.*" with
        ' filterIndex 2 preselects All.
        Dim dlg As New OpenFileDialog
        dlg.Filter = filter
        dlg.FilterIndex = filterIndex
        dlg.InitialDirectory = initialPath
        lngResult = dlg.ShowDialog(frm)
        If lngResult = DialogResult.OK Then
            sResult = dlg.FileName()
        End If
        dlg.Dispose()
        dlg = Nothing
        Return sResult
    End Function
    Public Function ShowSaveDialog(ByVal initialPath As String, ByVal filter As String, ByVal filterIndex As Integer, ByVal frm As Form) As String
        Dim lngResult As DialogResult = DialogResult.Retry
        Dim sResult As String = ""
        Dim dlg As New SaveFileDialog
        dlg.Filter = filter
        dlg.FilterIndex = filterIndex
        dlg.InitialDirectory = initialPath
        lngResult = dlg.ShowDialog(frm)
        If lngResult = DialogResult.OK Then
            sResult = dlg.FileName
        End If
        dlg.Dispose()
        dlg = Nothing
        Return sResult
    End Function
    Public Function ShowFolderDialog(ByVal initialPath As String, ByVal rootFolder As Environment.SpecialFolder, ByVal showNewFolderButton As Boolean, ByVal description As String, ByVal frm As Form) As String
        Dim lngResult As DialogResult
        Dim dlg As New FolderBrowserDialog
        Dim sResult As String = ""
        dlg.RootFolder = rootFolder
        dlg.ShowNewFolderButton = showNewFolderButton
        ' The initial path becomes the preselected folder, and the browser shows only folders
        ' under rootFolder.
        dlg.SelectedPath = initialPath
        dlg.Description = description
        lngResult = dlg.ShowDialog(frm)
        If lngResult = DialogResult.OK Then
            sResult = dlg.SelectedPath()
        End If
        dlg.Dispose()
        dlg = Nothing
        Return sResult
    End Function

End Module
