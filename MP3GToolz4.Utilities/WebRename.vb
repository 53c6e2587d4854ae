''' <summary>
''' Client of the rename lookup service: asks it for the artist, title, disc and track of a file
''' name. The address is the appSettings key "WebRenameUrl" of the program's .config, with the
''' name appended; the service answers a DataSet as XML (Artist, Title, DiscNo, TrackNo).
''' </summary>
Public Class WebRename
    ''' <summary>Returns the service's DataSet, or Nothing when it knows no such name or can't be reached.</summary>
    Public Function Rename(ByVal filename As String) As DataSet
        Dim ds As New DataSet
        Try
            ds.ReadXml(System.Configuration.ConfigurationManager.AppSettings("WebRenameUrl") & Uri.EscapeDataString(filename))
        Catch ex As System.Net.WebException
            Return Nothing
        End Try
        If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return Nothing
        Return ds
    End Function
End Class
