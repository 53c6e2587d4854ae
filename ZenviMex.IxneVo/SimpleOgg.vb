''' <summary>
''' Reads an Ogg file's tag with SimpleOggTag_dotnet's OggTag and, when HasTag is set, builds a new
''' MusicTag that the Tag property returns. TagFactory picks this reader for ".ogg" names. On a
''' missing tag, ReadTag returns False and any earlier MusicTag stays in place. Null strings are
''' skipped, duration goes through CInt, and track and year are copied only when numeric. UseBass
''' just stores a flag.
''' </summary>
Public Class SimpleOgg
    Inherits ITagReader
    Private mt As MusicTag = Nothing
    Dim _UseBass As Boolean = True

    Public Overrides Function ReadTag(ByVal strFileName As String) As Boolean
        Dim tag As New SimpleOggTag_dotnet.OggTag(strFileName)
        If tag.HasTag Then
            mt = New MusicTag
            If tag.Album IsNot Nothing Then mt.Album = tag.Album
            If tag.Artist IsNot Nothing Then mt.Artist = tag.Artist
            If tag.Comment IsNot Nothing Then mt.Comment = tag.Comment
            If tag.Genre IsNot Nothing Then mt.Genre = tag.Genre
            If tag.Title IsNot Nothing Then mt.Title = tag.Title
            mt.Duration = CInt(tag.Duration)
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

    Public Property UseBass() As Boolean
        Get
            Return _UseBass
        End Get
        Set(ByVal Value As Boolean)
            _UseBass = Value
        End Set
    End Property
End Class
