''' <summary>
''' Reads an MP3's ID3 tag with the ID3Tag class and, when the file has a tag, copies it into a
''' fresh MusicTag that Tag returns. Without a tag, ReadTag returns False and the field keeps its
''' previous value. Null strings are skipped, track and year are converted only when numeric, and
''' SupportsFile answers False for every name.
''' </summary>
Public Class SimpleID3
    Inherits ITagReader
    Private mt As MusicTag = Nothing

    Public Overrides Function ReadTag(ByVal strFileName As String) As Boolean
        Dim tag As New ck.SimpleID3.ID3Tag(strFileName)
        If tag.HasTag Then
            mt = New MusicTag
            If tag.Album IsNot Nothing Then mt.Album = tag.Album
            If tag.Artist IsNot Nothing Then mt.Artist = tag.Artist
            If tag.Comment IsNot Nothing Then mt.Comment = tag.Comment
            If tag.Genre IsNot Nothing Then mt.Genre = tag.Genre
            If tag.Title IsNot Nothing Then mt.Title = tag.Title
            mt.Duration = tag.Duration
            If IsNumeric(tag.Track) Then mt.Track = CInt(tag.Track)
            If IsNumeric(tag.Year) Then mt.Year = CInt(tag.Year)
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function SupportsFile(ByVal strFileName As String) As Boolean
        Return False
    End Function

    Public Overrides Property Tag() As MusicTag
        Get
            Return mt
        End Get
        Set(ByVal Value As MusicTag)
            mt = Value
        End Set
    End Property

End Class
