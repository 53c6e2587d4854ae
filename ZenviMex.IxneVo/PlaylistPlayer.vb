' Plays the items of the current playlist back to back through two file players. CueEvent loads
' the first unplayed item into PlayerNew. PlayEvent starts that player, fades out the previous
' Player and makes the new one current. After each start, one-shot timers are armed from the
' remaining length, so the cue timer loads the following item CueDiff seconds before the play
' timer swaps players at the cue-out point. Play, Next, Pause, Stop and a seek through
' StreamPosition cancel or re-arm the same timers, and progress is reported to the PlayStatus
' callback given to the constructor.
Imports System.Threading
Imports Un4seen.BassLib21
Imports Un4seen.BassLib21.Bass


Public Class PlaylistPlayer

    Implements iFilePlayer

    ''' <summary>
    ''' Listeners get the event type, the item (Nothing except on CueEvent), the playlist index and
    ''' an item index, which is -1 on BeforeCueEvent and 0 from Pause, Stop, StopFade and a resumed
    ''' Play.
    ''' </summary>
    Public Delegate Sub PlayStatus(ByVal pst As PlayStatusType, ByVal pli As Playlist.PlaylistItem, _
        ByVal curPlaylist As Integer, ByVal curItemIndex As Integer)
    ''' <summary>
    ''' Called on the caller's thread from Play and Next, but on a thread-pool thread when a cue or
    ''' play timer fires, so listeners that touch controls must marshal to the UI thread.
    ''' </summary>
    Private _ps As PlayStatus
    ''' <summary>
    ''' A normal track change raises BeforeCueEvent and CueEvent when the next file is loaded, then
    ''' PlayEvent and AfterPlayEvent around the swap of players.
    ''' </summary>
    Public Enum PlayStatusType
        BeforeCueEvent
        BreakAfterEvent
        CueEvent
        EndEvent
        PauseEvent
        PlayEvent
        AfterPlayEvent
        StopEvent
        TalkOverEvent
    End Enum

    ''' <summary>
    ''' The audible player; Nothing until the first PlayEvent, which is why every pass-through
    ''' member checks it first.
    ''' </summary>
    Private Player As iFilePlayer
    ''' <summary>
    ''' Loaded and positioned but not started; set by CueEvent, handed to Player and cleared by
    ''' PlayEvent, and while it is set CueEvent loads nothing else.
    ''' </summary>
    Private PlayerNew As iFilePlayer
    ''' <summary>
    ''' Holds the result of the last BASS call made in the constructor.
    ''' </summary>
    Private BB As Bass.BassBool
    Private Bass As New Bass
    Private BassFX As New BassFX
    Private BassWMA As New BassWMA
    Private BassCD As New BassCD
    Private HasInitBass As Boolean = False
    Private _LogFile As String = ""

    ''' <summary>
    ''' While True, CueEvent loads nothing, so the next play timer's PlayEvent finds no cued player
    ''' and playback ends with the current item.
    ''' </summary>
    Private _BreakAfter As Boolean
    Private _Playlists As Playlists
    Private _Compressor As CompressorLimiter
    Private _Equalizer As Equalizer
    Private _Filename As String = ""
    ''' <summary>
    ''' Index of the last cued item in the current playlist, -1 before any cue; it keeps its old
    ''' value when CueEvent finds no unplayed item.
    ''' </summary>
    Private CurItem As Integer = -1
    Private PLI As Playlist.PlaylistItem
    ''' <summary>
    ''' Seconds the cue timer fires ahead of the play timer, so the next file is already loaded that
    ''' long before it must start.
    ''' </summary>
    Private CueDiff As Single = 5.0F
    Private _TalkOver As Boolean = False
    Private _UseDatabase As Boolean = False
    ''' <summary>
    ''' Applied as StreamVolume while talk-over is on; turning talk-over off sets the volume back to
    ''' 100.
    ''' </summary>
    Private _TalkOverVolume As Short = 50

    Public Property BreakAfter() As Boolean
        Get
            Return _BreakAfter
        End Get
        Set(ByVal value As Boolean)
            _BreakAfter = value
        End Set
    End Property

    Public Property Compressor() As CompressorLimiter
        Get
            Return _Compressor
        End Get
        Set(ByVal Value As CompressorLimiter)
            _Compressor = Value
        End Set
    End Property
    Public Property Equalizer() As Equalizer
        Get
            Return _Equalizer
        End Get
        Set(ByVal Value As Equalizer)
            _Equalizer = Value
        End Set
    End Property

    Public Property Playlists() As Playlists
        Get
            Return _Playlists
        End Get
        Set(ByVal Value As Playlists)
            _Playlists = Value
        End Set
    End Property

    ''' <summary>
    ''' Are we talking over the player?
    ''' </summary>
    ''' <remarks>This will adjust the volume of the player</remarks>
    Public Property TalkOver() As Boolean
        Get
            Return _TalkOver
        End Get
        Set(ByVal value As Boolean)
            _TalkOver = value

            ' Only the current player changes here; a player cued later gets the lowered volume
            ' when PlayEvent starts it.
            If _TalkOver Then
                If Not Player Is Nothing Then Player.StreamVolume = _TalkOverVolume
            Else
                If Not Player Is Nothing Then Player.StreamVolume = 100
            End If

        End Set
    End Property

    Public Property TalkOverVolume() As Short
        Get
            Return _TalkOverVolume
        End Get
        Set(ByVal value As Short)
            _TalkOverVolume = value

            ' Setting the level while talk-over is off still writes 100 to the player, overwriting
            ' any StreamVolume set directly.
            If _TalkOver Then
                If Not Player Is Nothing Then Player.StreamVolume = _TalkOverVolume
            Else
                If Not Player Is Nothing Then Player.StreamVolume = 100
            End If
        End Set
    End Property

    Public Property UseDatabase() As Boolean
        Get
            Return _UseDatabase
        End Get
        Set(ByVal value As Boolean)
            _UseDatabase = value
        End Set
    End Property

#Region "IFilePlayer - Properties"

    ''' <summary>
    ''' With no current player, Exit Property makes each getter in this region return its type's
    ''' default (0, Nothing or False), and each setter is ignored.
    ''' </summary>
    Public Property AudioKey() As Short Implements iFilePlayer.AudioKey
        Get
            If Player Is Nothing Then Exit Property
            Return Player.AudioKey
        End Get
        Set(ByVal value As Short)
            If Player Is Nothing Then Exit Property
            Player.AudioKey = value
        End Set
    End Property

    Public Property CueIn() As Single Implements iFilePlayer.CueIn
        Get
            If Player Is Nothing Then Exit Property
            Return Player.CueIn
        End Get
        Set(ByVal value As Single)
            If Player Is Nothing Then Exit Property
            Player.CueIn = value
        End Set
    End Property

    Public Property CueOut() As Single Implements iFilePlayer.CueOut
        Get
            If Player Is Nothing Then Exit Property
            Return Player.CueOut
        End Get
        Set(ByVal value As Single)
            If Player Is Nothing Then Exit Property
            Player.CueOut = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the current player's file, which differs from the _Filename field that names the file
    ''' CueEvent is loading.
    ''' </summary>
    Public Property Filename() As String Implements iFilePlayer.Filename
        Get
            If Player Is Nothing Then Exit Property
            Return Player.Filename
        End Get
        Set(ByVal value As String)
            If Player Is Nothing Then Exit Property
            Player.Filename = value
        End Set
    End Property

    Public Property StreamID() As Integer Implements iFilePlayer.StreamID
        Get
            If Player Is Nothing Then Exit Property
            Return Player.StreamID
        End Get
        Set(ByVal value As Integer)
            If Player Is Nothing Then Exit Property
            Player.StreamID = value
        End Set
    End Property

    Public ReadOnly Property StreamLength() As Single Implements iFilePlayer.StreamLength
        Get
            If Player Is Nothing Then Exit Property
            Return Player.StreamLength
        End Get
    End Property

    Public Property StreamPosition() As Single Implements iFilePlayer.StreamPosition
        Get
            If Player Is Nothing Then Exit Property
            Return Player.StreamPosition
        End Get
        Set(ByVal value As Single)
            If Player Is Nothing Then Exit Property
            Player.StreamPosition = value

            Log.Write(_LogFile, "KillCueTimer")
            KillCueTimer()
            KillPlayTimer()
            ' While paused they stay stopped until Play or Pause resumes the track.
            If Player.StreamState = iFilePlayer.FilePlayState.Paused Then Exit Property

            ' Example: length 200, seek to 100, CueOut 10 gives leftTime 90, so the cue timer
            ' fires in 85 s and the play timer in 90 s; with leftTime under CueDiff the cue timer
            ' is not armed and only an earlier cue can be started.
            Dim leftTime As Single = Player.StreamLength - Player.StreamPosition - Player.CueOut

            Log.Write(_LogFile, "StartCueTimer: " & (leftTime - CueDiff).ToString())
            StartCueTimer(leftTime - CueDiff)

            Log.Write(_LogFile, "StartPlayTimer: " & (leftTime).ToString())
            StartPlayTimer(leftTime)
        End Set
    End Property

    Public ReadOnly Property StreamState() As iFilePlayer.FilePlayState Implements iFilePlayer.StreamState
        Get
            If Player Is Nothing Then Exit Property
            Return Player.StreamState
        End Get
    End Property

    Private CurrentVolume As Short = 100
    ''' <summary>
    ''' A value set here is overwritten by the TalkOver and TalkOverVolume setters and by PlayEvent
    ''' while talk-over is on.
    ''' </summary>
    Public Property StreamVolume() As Short Implements iFilePlayer.StreamVolume
        Get
            If Player Is Nothing Then Exit Property
            Return Player.StreamVolume
        End Get
        Set(ByVal value As Short)
            If Player Is Nothing Then Exit Property
            Player.StreamVolume = value
        End Set
    End Property

    Public ReadOnly Property SupportsDSP() As Boolean Implements iFilePlayer.SupportsDSP
        Get
            If Player Is Nothing Then Exit Property
            Return Player.SupportsDSP
        End Get
    End Property

    Public ReadOnly Property UsesDirectShow() As Boolean Implements iFilePlayer.UsesDirectShow
        Get
            If Player Is Nothing Then Exit Property
            Return Player.UsesDirectShow
        End Get
    End Property

    Private _VideoOutput As Windows.Forms.Control
    ''' <summary>
    ''' Kept here so CueEvent can hand it to each newly opened player; it also goes to the current
    ''' player at once if there is one.
    ''' </summary>
    Public Property VideoOutput() As System.Windows.Forms.Control Implements iFilePlayer.VideoOutput
        Get
            Return _VideoOutput
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            _VideoOutput = Value
            If Player Is Nothing Then Exit Property
            Player.VideoOutput = Value
        End Set
    End Property

    Private _VideoPreview As Windows.Forms.Control
    Public Property VideoPreview() As System.Windows.Forms.Control Implements iFilePlayer.VideoPreview
        Get
            Return _VideoPreview
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            _VideoPreview = Value
            If Player Is Nothing Then Exit Property
            Player.VideoPreview = Value
        End Set
    End Property

#End Region

    Public Sub New(ByVal ps As PlayStatus, ByVal InitBassLibrary As Boolean, ByVal handle As IntPtr)
        _ps = ps
        _Playlists = New Playlists
        _Compressor = New CompressorLimiter
        _Equalizer = New Equalizer

        If InitBassLibrary Then
            HasInitBass = True

            ' Opens output device 1 at 44100 Hz for the given window handle; a failure only shows
            ' the BASS error text, and construction continues.
            BB = BASS_Init(1, 44100, Bass.Bass_DeviceFlags.BASS_DEVICE_DEFAULT, handle.ToInt32, 0)
            If BB = BassBool.FALSE Then
                MsgBox(Bass.BASS_GetErrorDescription(BASS_ErrorGetCode))
            End If

            BB = BASS_Start()
            If BB = BassBool.FALSE Then
                MsgBox(Bass.BASS_GetErrorDescription(BASS_ErrorGetCode))
            End If
        End If


        ' Playback starts from the first playlist.
        _Playlists.CurrentPlaylist = 0

        ' The log path becomes the executing assembly's folder plus Logs\IxneVo.MediaLibrary.log.
        _LogFile = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location.ToString)
        If Not _LogFile.EndsWith("\") Then _LogFile += "\"
        _LogFile += "Logs\"
        If Not IO.Directory.Exists(_LogFile) Then
            ' A failure to create the folder is ignored, and the path is still used.
            Try
                IO.Directory.CreateDirectory(_LogFile)
            Catch ex As Exception

            End Try
        End If
        _LogFile += "IxneVo.MediaLibrary.log"
    End Sub

#Region "Cue Event"

    ''' <summary>
    ''' A one-shot System.Threading.Timer, so CueEvent runs on a thread-pool thread; the delegate is
    ''' kept beside it.
    ''' </summary>
    Private CueTimer As Timer
    Private tcbCue As TimerCallback

    ''' <summary>
    ''' A negative delay arms nothing, and zero fires at once; the zero period makes the timer fire
    ''' once, and it replaces the field without disposing a previous timer, so callers kill the old
    ''' one first.
    ''' </summary>
    Private Sub StartCueTimer(ByVal seconds As Single)
        If seconds < 0 Then Exit Sub

        tcbCue = New TimerCallback(AddressOf CueEvent)
        CueTimer = New Timer(tcbCue, 69, TimeSpan.FromSeconds(seconds), TimeSpan.FromSeconds(0))
    End Sub

    ''' <summary>
    ''' Does nothing when no timer is armed; errors from Dispose are ignored, and both fields are
    ''' cleared in every case.
    ''' </summary>
    Private Sub KillCueTimer()
        If CueTimer Is Nothing Then Exit Sub

        Try
            CueTimer.Dispose()
        Catch ex As Exception

        Finally
            CueTimer = Nothing
            tcbCue = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Takes the first unplayed item of the current playlist and loads it into PlayerNew. It does
    ''' nothing when BreakAfter is set, an item is already cued or no item is left, and PlayerNew
    ''' then stays as it was.
    ''' </summary>
    Private Sub CueEvent(ByVal state As Object)
        If _BreakAfter Then Exit Sub
        ' A cued item is kept for the next PlayEvent, so Play, Next or a seek neither drop its
        ' player unclosed nor skip the item, which is already marked played.
        If Not PlayerNew Is Nothing Then Exit Sub

        Log.Write(_LogFile, "BeforeCueEvent")
        ' Raised before the search, with no item and index -1, even when the search then finds
        ' nothing to cue.
        _ps(PlayStatusType.BeforeCueEvent, Nothing, _Playlists.CurrentPlaylist, -1)

        ' Cleared so that an empty value after the loop means the playlist has no unplayed item.
        _Filename = ""

        For i As Integer = 0 To _Playlists.Item(_Playlists.CurrentPlaylist).Count - 1
            If Not _Playlists.Item(_Playlists.CurrentPlaylist).Item(i).Played Then

                ' Marked as soon as it is chosen, so no later CueEvent picks it again even though
                ' it has not yet been heard.
                _Playlists.Item(_Playlists.CurrentPlaylist).Item(i).Played = True
                _Playlists.Item(_Playlists.CurrentPlaylist).RefreshRemainingTime()

                PLI = _Playlists.Item(_Playlists.CurrentPlaylist).Item(i)

                _Filename = PLI.FileName
                CurItem = i

                Log.Write(_LogFile, "Found File: " & _Filename)

                Exit For
            End If
        Next

        If _Filename = "" Then Exit Sub

        Log.Write(_LogFile, "Opening File: " & _Filename)
        PlayerNew = FilePlayerFactory.OpenFile(_Filename)

        Log.Write(_LogFile, "Setting Video Output")
        PlayerNew.VideoPreview = _VideoPreview
        PlayerNew.VideoOutput = _VideoOutput

        Log.Write(_LogFile, "Loading File: " & _Filename)
        PlayerNew.Load()
        If PlayerNew.VideoOutput Is Nothing Then Log.Write(_LogFile, "Video Output is nothing")

        Log.Write(_LogFile, "Cueing File: " & _Filename)

        ' A non-zero CueOut on the item means stored cue points, such as DetectCuePoints writes;
        ' they are copied and the player is placed at CueIn, otherwise the player's own Cue
        ' decides.
        If _Playlists.Item(_Playlists.CurrentPlaylist).Item(CurItem).CueOut <> 0.0F Then
            PlayerNew.CueIn = _Playlists.Item(_Playlists.CurrentPlaylist).Item(CurItem).CueIn
            PlayerNew.CueOut = _Playlists.Item(_Playlists.CurrentPlaylist).Item(CurItem).CueOut

            PlayerNew.StreamPosition = PlayerNew.CueIn
        Else
            PlayerNew.Cue()
        End If


        ' Karaoke items always start at position 0, even when a CueIn was copied above; the CueOut
        ' stays.
        If _Playlists.Item(_Playlists.CurrentPlaylist).PlaylistType = Playlist.ePlaylistType.Karaoke Then
            Log.Write(_LogFile, "It's Karaoke, so setting the position to 0")
            PlayerNew.StreamPosition = 0
        End If

        Log.Write(_LogFile, "CueEvent")
        ' Listeners hear of the cue before the equalizer and compressor are attached to the new
        ' stream.
        _ps(PlayStatusType.CueEvent, PLI, _Playlists.CurrentPlaylist, CurItem)

        ' Each processor is shut down, pointed at the new StreamID, started and refreshed; for a
        ' player without DSP both keep the stream they had.
        If PlayerNew.SupportsDSP Then
            Log.Write(_LogFile, "InitEqualizer")
            _Equalizer.QuitEqualizer()
            _Equalizer.StreamID = PlayerNew.StreamID
            _Equalizer.InitEqualizer()
            _Equalizer.Update()
        End If

        If PlayerNew.SupportsDSP Then
            Log.Write(_LogFile, "InitCompressor")
            _Compressor.QuitCompressor()
            _Compressor.StreamID = PlayerNew.StreamID
            _Compressor.InitCompressor()
            _Compressor.Update()
        End If
    End Sub

#End Region

#Region "Play Event"

    Private PlayTimer As Timer
    Private tcbPlay As TimerCallback

    Private Sub StartPlayTimer(ByVal seconds As Single)
        If seconds < 0 Then Exit Sub

        tcbPlay = New TimerCallback(AddressOf PlayEvent)
        PlayTimer = New Timer(tcbPlay, 69, TimeSpan.FromSeconds(seconds), TimeSpan.FromSeconds(0))
    End Sub

    Private Sub KillPlayTimer()
        If PlayTimer Is Nothing Then Exit Sub

        Try
            PlayTimer.Dispose()
        Catch ex As Exception
        Finally
            PlayTimer = Nothing
            tcbPlay = Nothing
        End Try
    End Sub

    Private Sub PlayEvent(ByVal state As Object)
        Dim nextItem As Playlist.PlaylistItem


        ' With nothing cued (end of playlist, BreakAfter or nothing loaded) no timers are
        ' re-armed, so automatic progression stops.
        If PlayerNew Is Nothing Then
            Log.Write(_LogFile, "Error: The New Player is nothing in the PlayEvent()")
            Exit Sub
        End If

        Log.Write(_LogFile, "Playing: " & _Filename)
        ' The new track starts before the old player fades out below, so the two overlap during
        ' the fade.
        PlayerNew.Play()

        ' Keeps the outgoing track at the talk-over level until it fades.
        If _TalkOver = True AndAlso Not Player Is Nothing Then Player.StreamVolume = _TalkOverVolume

        '//Due to using library syncs progress
        '//all over the joint, it's possable to be off by about a half sec
        '//so need to set a few diffrent cue events

        Log.Write(_LogFile, "KillCueTimer")
        KillCueTimer()

        ' Example: length 180, CueOut 3, position 2 gives tt 170, so the next cue is in 170 s; a
        ' track shorter than CueDiff gives tt below 1, and the cue timer fires after 1 s.
        Dim tt As Integer = CInt(PlayerNew.StreamLength - PlayerNew.CueOut - (PlayerNew.StreamPosition + 5))

        If tt < 1 Then
            Log.Write(_LogFile, "StartCueTimer: " & 1.ToString())
            StartCueTimer(1.0F)
        Else
            Log.Write(_LogFile, "StartCueTimer: " & CStr(PlayerNew.StreamLength - PlayerNew.CueOut - (PlayerNew.StreamPosition + CueDiff)))
            StartCueTimer(PlayerNew.StreamLength - PlayerNew.CueOut - (PlayerNew.StreamPosition + CueDiff))
        End If

        KillPlayTimer()

        Log.Write(_LogFile, "StartPlayTimer: " & CStr(PlayerNew.StreamLength - PlayerNew.CueOut - PlayerNew.StreamPosition))
        ' For the same numbers the swap to the next item happens in 175 s, when this track reaches
        ' its cue-out point.
        StartPlayTimer(PlayerNew.StreamLength - PlayerNew.CueOut - PlayerNew.StreamPosition)

        Log.Write(_LogFile, "PlayEvent")
        ' nextItem is Nothing at both callbacks, so listeners identify the track by CurItem.
        _ps(PlayStatusType.PlayEvent, nextItem, _Playlists.CurrentPlaylist, CurItem)

        If Not Player Is Nothing Then
            Log.Write(_LogFile, "StopFade")
            Player.StopFade()
        End If

        nextItem = Nothing

        ' From here all pass-through members and seeks act on the new track.
        Player = PlayerNew
        PlayerNew = Nothing

        _Filename = ""

        Log.Write(_LogFile, "AfterPlayEvent")
        _ps(PlayStatusType.AfterPlayEvent, nextItem, _Playlists.CurrentPlaylist, CurItem)

        If _TalkOver = True Then Player.StreamVolume = _TalkOverVolume
    End Sub

#End Region

#Region "End Event"

    Private EndTimer As Timer
    Private tcbEnd As TimerCallback

    Private Sub StartEndTimer(ByVal seconds As Single)
        If seconds < 0 Then Exit Sub

        tcbEnd = New TimerCallback(AddressOf EndEvent)
        EndTimer = New Timer(tcbEnd, 69, TimeSpan.FromSeconds(seconds), TimeSpan.FromSeconds(0))
    End Sub

    Private Sub KillEndTimer()
        If EndTimer Is Nothing Then Exit Sub

        Try
            EndTimer.Dispose()
        Catch ex As Exception

        Finally
            EndTimer = Nothing
            tcbEnd = Nothing
        End Try
    End Sub

    Private Sub EndEvent(ByVal state As Object)
        MsgBox("EndEvent")
    End Sub

#End Region

    Public Sub [Next]()
        ' Starts the cued item, or cues and starts the next unplayed one, at once, without waiting
        ' for the timers.
        CueEvent(25)
        PlayEvent(25)
    End Sub

    Public Sub ToListView(ByRef Listview1 As Windows.Forms.ListView)
        Listview1.SuspendLayout()

        Listview1.Items.Clear()
        Dim lvi As Windows.Forms.ListViewItem
        ' One row per item of the current playlist; the second overload does the same for any
        ' playlist index.
        For i As Integer = 0 To _Playlists.Item(_Playlists.CurrentPlaylist).Count - 1
            lvi = New Windows.Forms.ListViewItem(_Playlists.Item(_Playlists.CurrentPlaylist).Item(i).Description.ToUpper(Globalization.CultureInfo.CurrentCulture))
            ' The time string is hh:mm:ss, so characters 3 to 7 give mm:ss; 245 s becomes
            ' "00:04:05" and shows "04:05", and any hours are dropped (3725 s shows "02:05").
            lvi.SubItems.Add(TimeSpan.FromSeconds(_Playlists.Item(_Playlists.CurrentPlaylist).Item(i).Duration).ToString.Substring(3, 5))

            ' The check box mirrors Played, so items that are already cued or heard appear ticked.
            If _Playlists.Item(_Playlists.CurrentPlaylist).Item(i).Played Then
                lvi.Checked = True
            Else
                lvi.Checked = False
            End If

            ' The file name travels in Tag so a caller can find the file from a selected row.
            lvi.Tag = _Playlists.Item(_Playlists.CurrentPlaylist).Item(i).FileName

            If Not Listview1.SmallImageList Is Nothing Then
                ' Image 3 is used only when the list has a small image list; otherwise rows have
                ' no image.
                lvi.ImageIndex = 3
                Listview1.Items.Add(lvi)
            Else
                Listview1.Items.Add(lvi)
            End If

            lvi = Nothing
        Next

        Listview1.ResumeLayout()
    End Sub

    Public Sub ToListView(ByRef Listview1 As Windows.Forms.ListView, ByVal index As Integer)
        Listview1.SuspendLayout()

        Listview1.Items.Clear()
        Dim lvi As Windows.Forms.ListViewItem
        ' index must be a valid playlist index for Playlists.Item.
        For i As Integer = 0 To _Playlists.Item(index).Count - 1
            lvi = New Windows.Forms.ListViewItem(_Playlists.Item(index).Item(i).Description.ToUpper(Globalization.CultureInfo.CurrentCulture))
            lvi.SubItems.Add(TimeSpan.FromSeconds(_Playlists.Item(index).Item(i).Duration).ToString.Substring(3, 5))

            If _Playlists.Item(index).Item(i).Played Then
                lvi.Checked = True
            Else
                lvi.Checked = False
            End If

            lvi.Tag = _Playlists.Item(index).Item(i).FileName

            If Not Listview1.SmallImageList Is Nothing Then
                lvi.ImageIndex = 3
                Listview1.Items.Add(lvi)
            Else
                Listview1.Items.Add(lvi)
            End If

            lvi = Nothing
        Next

        Listview1.ResumeLayout()
    End Sub


#Region "IFilePlayer - Methods"

    Public Sub Close() Implements iFilePlayer.Close
    End Sub

    Public Sub Cue() Implements iFilePlayer.Cue
    End Sub

    Public Sub Load() Implements iFilePlayer.Load
    End Sub

    Public Sub Pause() Implements iFilePlayer.Pause
        If Player Is Nothing Then Exit Sub
        Player.Pause()
        ' Pause toggles. The cue and play timers stop with the track and are armed again from its
        ' position when it resumes, as a seek arms them.
        KillCueTimer()
        KillPlayTimer()
        ' Running after the toggle means the track has just resumed, so both timers restart from
        ' the current position.
        If Player.StreamState = iFilePlayer.FilePlayState.Running Then
            StartCueTimer(Player.StreamLength - Player.StreamPosition - Player.CueOut - CueDiff)
            StartPlayTimer(Player.StreamLength - Player.StreamPosition - Player.CueOut)
        End If
        ' The item index is always 0 here, not CurItem.
        _ps(PlayStatusType.PauseEvent, Nothing, Me.Playlists.CurrentPlaylist, 0)
    End Sub

    ''' <summary>
    ''' Resumes a paused track. In any other state, including while playing, it starts the cued item,
    ''' or cues and starts the next unplayed one, immediately.
    ''' </summary>
    Public Sub Play() Implements iFilePlayer.Play
        ' The first Play, before any track has started, cues and starts the first unplayed item;
        ' if there is none, nothing happens.
        If Player Is Nothing Then
            Debug.WriteLine("CueEvent")
            CueEvent(25)
            Debug.WriteLine("PlayEvent")
            PlayEvent(25)
            Exit Sub
        End If

        If Player.StreamState = iFilePlayer.FilePlayState.Paused Then
            Player.Play()
            ' Pause stopped the timers, so they are armed again from the position.
            StartCueTimer(Player.StreamLength - Player.StreamPosition - Player.CueOut - CueDiff)
            StartPlayTimer(Player.StreamLength - Player.StreamPosition - Player.CueOut)
            _ps(PlayStatusType.PlayEvent, Nothing, Me.Playlists.CurrentPlaylist, 0)
        Else
            Debug.WriteLine("CueEvent")
            CueEvent(25)
            Debug.WriteLine("PlayEvent")
            PlayEvent(25)
        End If
    End Sub

    Public Sub [Stop]() Implements iFilePlayer.Stop
        If Player Is Nothing Then Exit Sub

        Log.Write(_LogFile, "[Stop]")
        ' A cued PlayerNew is left loaded, so the next Play starts that item rather than a fresh
        ' one.
        Player.Stop()

        Log.Write(_LogFile, "StopEvent")
        _ps(PlayStatusType.StopEvent, Nothing, Me.Playlists.CurrentPlaylist, 0)

        Log.Write(_LogFile, "KillCueTimer")
        KillCueTimer()
        KillPlayTimer()
        ' With all timers gone, nothing is cued or started until Play or Next is called.
        KillEndTimer()
    End Sub

    Public Sub StopFade() Implements iFilePlayer.StopFade
        If Player Is Nothing Then Exit Sub

        Log.Write(_LogFile, "StopFade")
        ' Same as Stop, except the current track fades out instead of stopping at once.
        Player.StopFade()

        Log.Write(_LogFile, "StopEvent")
        _ps(PlayStatusType.StopEvent, Nothing, Me.Playlists.CurrentPlaylist, 0)

        Log.Write(_LogFile, "KillCueTimer")
        KillCueTimer()
        KillPlayTimer()
        KillEndTimer()
    End Sub

#End Region

End Class
