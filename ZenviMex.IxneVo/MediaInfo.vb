' Gives the UI a modal editor for one media entry. It also looks up a file's DJMusic database
' record by matching the file name exactly and the folder, without its drive, as a prefix.
Imports ZenviMex.IxneVo.Data
Imports System.Windows.Forms
Imports System.IO
Imports System.Data.SqlClient
Imports OrmLib

Public Class MediaInfo
    Public Shared Sub ShowEditDialog(ByVal IncNo As Short, ByRef owner As IWin32Window)
        Dim infoEditor As New MediaInfoEditor
        With infoEditor
            .IncNo = New System.Data.SqlTypes.SqlInt16(IncNo)
        End With
        Dim rv As DialogResult = infoEditor.ShowDialog(owner)

        ' On OK the chosen rating index is only shown in a message box, and nothing is saved here.
        If rv = Windows.Forms.DialogResult.OK Then
            MsgBox(infoEditor.tRating.SelectedIndex)
        End If
        Try
            infoEditor.Dispose()
        Catch ex As Exception
        Finally
            infoEditor = Nothing
        End Try
    End Sub

    Public Overloads Shared Function GetDBInfo(ByVal filename As String) As DJMusic
        Dim m_MusicManager As New DataManager(Config.Dsn)
        Dim fn, fp As String
        fn = Path.GetFileName(filename)
        ' Substring(2) drops the drive letter and colon, so "D:\Music\Pop\a.mp3" searches for
        ' "\Music\Pop\". A name with no folder part makes Substring throw.
        fp = Path.GetDirectoryName(filename).Substring(2)
        If Not fp.EndsWith("\") Then fp &= "\"
        m_MusicManager.QueryCriteria.And(JoinPath.DJMusic.Columns.Filename, fn, MatchType.Exact)
        m_MusicManager.QueryCriteria.And(JoinPath.DJMusic.Columns.FilePath, fp, MatchType.StartsWith)
        Dim tbl As DJMusic = m_MusicManager.GetDJMusic()
        If tbl Is Nothing Then
            m_MusicManager = Nothing
            Return Nothing
        End If
        Return tbl
    End Function

    Public Overloads Shared Function GetDBInfo(ByVal filename As String, ByVal sqlConn As SqlConnection) As DJMusic
        Dim m_MusicManager As New DataManager(sqlConn)
        m_MusicManager.QueryCriteria.And(JoinPath.DJMusic.Columns.Filename, Path.GetFileName(filename), MatchType.Exact)
        ' Unlike the other overload, no trailing backslash is added here, so "\Music\Pop" also
        ' prefix-matches "\Music\Popular".
        m_MusicManager.QueryCriteria.And(JoinPath.DJMusic.Columns.FilePath, Path.GetDirectoryName(filename).Substring(2), MatchType.StartsWith)
        Dim tbl As DJMusic = m_MusicManager.GetDJMusic()
        If tbl Is Nothing Then
            m_MusicManager = Nothing
            Return Nothing
        End If
        Return tbl
    End Function
End Class
