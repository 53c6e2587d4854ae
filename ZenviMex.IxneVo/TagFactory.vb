' Chooses a tag reader by file extension and returns its MusicTag. It returns Nothing when the
' reader finds no tag or the extension is neither .mp3 nor .ogg.
Imports System
Imports System.IO

Public Class TagFactory
    Public Shared Function ReadTag(ByVal filename As String) As MusicTag
        ' Lowercasing lets ".MP3" and ".Ogg" match the cases. A name with no extension gives ""
        ' and falls through to Nothing.
        Dim ext As String = Path.GetExtension(filename).ToLower(System.Globalization.CultureInfo.CurrentCulture)
        Dim tagReader As ITagReader

        Select Case ext
            Case ".mp3"
                tagReader = New SimpleID3
                If tagReader.ReadTag(filename) Then
                    Return tagReader.Tag
                Else
                    tagReader = Nothing
                End If
            Case ".ogg"
                tagReader = New SimpleOgg
                If tagReader.ReadTag(filename) Then
                    Return tagReader.Tag
                Else
                    tagReader = Nothing
                End If
        End Select
        tagReader = Nothing
        Return Nothing
    End Function
End Class
