''' <summary>
''' The playlists a PlaylistPlayer plays; CurrentPlaylist is the index of the one playing.
''' </summary>
Public Class Playlists
    Inherits List(Of Playlist)

    Public CurrentPlaylist As Integer
End Class

''' <summary>
''' One playlist: its items in play order.
''' </summary>
Public Class Playlist
    Inherits List(Of PlaylistItem)

    Public Enum ePlaylistType
        Music
        Karaoke
    End Enum

    Public PlaylistType As ePlaylistType
    Public RemainingTime As Single

    ''' <summary>
    ''' Sums the durations of the items not yet played into RemainingTime.
    ''' </summary>
    Public Sub RefreshRemainingTime()
        RemainingTime = 0
        For Each pli As PlaylistItem In Me
            If Not pli.Played Then RemainingTime += pli.Duration
        Next
    End Sub

    ''' <summary>
    ''' CueIn is seconds from the start, CueOut seconds before the end; Duration in seconds.
    ''' </summary>
    Public Class PlaylistItem
        Public Played As Boolean
        Public FileName As String
        Public Description As String
        Public CueIn As Single
        Public CueOut As Single
        Public Duration As Single
    End Class
End Class
