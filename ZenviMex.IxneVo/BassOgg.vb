''' <summary>
''' Reads an Ogg file's tags through OggTag and copies them into a new MusicTag, which the Tag
''' property then returns. A read counts as successful only when the loaded track length is above
''' zero. Otherwise ReadTag returns False and leaves any earlier MusicTag in place. Null text fields
''' are skipped, and track and year are copied only when they are numeric. SupportsFile reports
''' False for every name, and UseBass only stores its flag.
''' </summary>
Public Class BassOgg
    Inherits ITagReader
    Private mt As MusicTag = Nothing
    Private _UseBass As Boolean = True

    Public Overrides Function ReadTag(ByVal strFileName As String) As Boolean
        Dim tag As New Un4seen.BassLib21.OggTag(strFileName)
        tag.Filename = strFileName
        tag.LoadOggTag()
        If tag.TrackLength > 0 Then
            mt = New MusicTag
            If tag.Album IsNot Nothing Then mt.Album = tag.Album
            If tag.Artist IsNot Nothing Then mt.Artist = tag.Artist
            If tag.Comment IsNot Nothing Then mt.Comment = tag.Comment
            If tag.Genre IsNot Nothing Then mt.Genre = tag.Genre
            If tag.Title IsNot Nothing Then mt.Title = tag.Title
            mt.Duration = tag.TrackLength
            If IsNumeric(tag.Track) Then mt.Track = tag.Track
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
            Return Me._UseBass
        End Get
        Set(ByVal Value As Boolean)
            Me._UseBass = Value
        End Set
    End Property
End Class
