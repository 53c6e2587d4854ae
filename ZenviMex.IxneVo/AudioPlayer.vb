' Plays one audio track through the BASS library and keeps an optional second player for karaoke
' graphics in step with it. Load opens a decode stream chosen by file extension, wraps it in a
' tempo stream, and then looks for a .cdg file beside the track. Play, Pause, Stop and seeks act
' on the tempo stream and are passed on to the graphics player when one exists. The decode handle
' supplies the length and the byte-to-second conversions, while the tempo handle is the channel
' that is heard and positioned. Filename must be set before Load, and Load must run before Cue or
' any playback call.
Imports Un4seen.BassLib21
Imports System.IO

Public Class AudioPlayer
    Implements iFilePlayer

    Private DidInit As Boolean = False

    Private BB As Bass.BassBool
    Private Bass As Bass
    Private BassFX As BassFX
    Private BassWMA As BassWMA
    Private BassCD As BassCD
    Private BassFlac As BassFlac

    Private _AudioKey As Short

    ''' <summary>
    ''' Cue points are in seconds; Cue fills both from the renderer, and these defaults stand until
    ''' then.
    ''' </summary>
    Private _CueIn As Single = 0
    Private _CueOut As Single = 1
    Private _Filename As String

    Private WithEvents _VideoOutput As Windows.Forms.Control
    Private WithEvents _VideoPreview As Windows.Forms.Control

    ''' <summary>
    ''' _StreamID is the decode handle created by Load; _StreamFX is the tempo stream built over it,
    ''' which is the channel that is played, paused, stopped and faded.
    ''' </summary>
    Private _StreamID As Integer
    Private _StreamFX As Integer
    ''' <summary>
    ''' Last known volume, which Play fades in to; both StreamVolume accessors update it.
    ''' </summary>
    Private _StreamVolume As Short = 100

    Private Const clipFileFilters As String = _
        "Video Files (wmv asf avi qt mov mpg mpeg m1v)|*.asf;*.wmv;*.avi;*.qt;*.mov;*.mpg;*.mpeg;*.m1v" _
        & "|Audio files (wav mpa mp2 mp3 au aif aiff snd)" & _
        "|*.wav;*.mpa;*.mp2;*.mp3;*.au;*.aif;*.aiff;*.snd|MIDI Files (mid midi rmi)" & _
        "|*.mid;*.midi;*.rmi|Image Files (jpg bmp gif tga)|*.jpg;*.bmp;*.gif;*.tga" & _
        "|All Files (*.*)|*.*"

    ''' <summary>
    ''' Second player for the graphics that go with the track; it is Nothing when no graphics are
    ''' found, and every CDG helper checks for that first.
    ''' </summary>
    Private IntPlayer As iFilePlayer

    Private Enum ClipType
        None
        AudioVideo
        VideoOnly
        AudioOnly
    End Enum
    Private Enum PlayState
        Init
        Stopped
        Paused
        Running
    End Enum

    ''' <summary>
    ''' Scans the file for cue points at a -40 threshold, then moves playback to the cue-in point.
    ''' </summary>
    Private Sub AudioFindEndOfSong()

        Dim R As MediaRenderer = New MediaRenderer(New MediaRenderer.RenderProgress(AddressOf RenderEvent))

        R.Threshold = -40
        R.RenderCuePoints(_Filename)

        _CueIn = R.CueIn
        ' R.CueOut is subtracted from the length, so it is read as a distance from the end: a
        ' 200-second track with R.CueOut of 5 gives _CueOut 195.
        _CueOut = StreamLength - R.CueOut
        R = Nothing

        ' Seeking through the property also moves the graphics to the new start.
        StreamPosition = _CueIn

    End Sub

    ''' <summary>
    ''' Progress callback the renderer needs; the progress is not used.
    ''' </summary>
    Private Sub RenderEvent(ByVal percentDone As Integer, ByVal bytesDone As Single, ByVal bytesTotal As Single, ByVal elapsedTime As Single)

    End Sub

    ''' <summary>
    ''' Looks for graphics named like the track in the same folder, e.g. C:\Songs\hit.mp3 gives
    ''' C:\Songs\hit.cdg.
    ''' </summary>
    Private Sub CDGLoad()
        Dim dir As String = Path.GetDirectoryName(_Filename)
        If Not dir.EndsWith("\") Then dir += "\"
        Dim fn As String = Path.GetFileNameWithoutExtension(Path.GetFileName(_Filename))
        Dim cdg As String = dir & fn & ".cdg"

        ' The previous graphics player is stopped and released first, so a reload does not keep
        ' the last track's graphics.
        If Not IntPlayer Is Nothing Then
            IntPlayer.Stop()
            IntPlayer.Close()
            IntPlayer = Nothing
        End If

        If File.Exists(cdg) Then
            ' The factory maps .cdg to a VideoPlayer and returns Nothing for an extension it does
            ' not list, hence the check.
            IntPlayer = FilePlayerFactory.OpenFile(cdg)
            If Not IntPlayer Is Nothing Then
                IntPlayer.VideoOutput = VideoOutput
                IntPlayer.VideoPreview = VideoPreview
                IntPlayer.Load()
            End If

        Else
            ' do nothing
        End If


        ' For a CD track, the .cda file itself is handed to a VideoPlayer as its graphics source,
        ' replacing IntPlayer.
        If Path.GetExtension(_Filename).ToLower(System.Globalization.CultureInfo.CurrentCulture) = ".cda" Then
            cdg = _Filename
            IntPlayer = New VideoPlayer()
            IntPlayer.Filename = cdg
            If Not IntPlayer Is Nothing Then
                IntPlayer.VideoOutput = VideoOutput
                IntPlayer.VideoPreview = VideoPreview
                IntPlayer.Load()
            End If
        End If
    End Sub

    Private Sub CDGSeek()
        If IntPlayer Is Nothing Then Return
        ' Graphics are set 0.15 s ahead of the audio. StreamPosition is in whole seconds, so audio
        ' at 42 s puts the graphics at 42.15 s.
        IntPlayer.StreamPosition = Me.StreamPosition + 0.15
    End Sub

    Private Sub CDGStop()
        If IntPlayer Is Nothing Then Return
        IntPlayer.Stop()
    End Sub

    Private Sub CDGPlay()
        If IntPlayer Is Nothing Then Return
        ' The outputs are copied again because the controls may have changed since Load.
        IntPlayer.VideoOutput = Me.VideoOutput
        IntPlayer.VideoPreview = Me.VideoPreview
        IntPlayer.Play()
        ' The graphics are started first and then aligned to the audio position.
        CDGSeek()
    End Sub

    Private Sub CDGPause()
        If IntPlayer Is Nothing Then Return
        IntPlayer.Pause()
    End Sub

    Public Sub Close() Implements iFilePlayer.Close
        BB = Bass.BASS_ChannelStop(_StreamFX)
        Bass.BASS_StreamFree(_StreamID)
        Bass.BASS_StreamFree(_StreamFX)
        ' The graphics player is stopped and closed with the track; Load opens it again.
        If Not IntPlayer Is Nothing Then
            IntPlayer.Stop()
            IntPlayer.Close()
            IntPlayer = Nothing
        End If
    End Sub

    Public Sub Cue() Implements iFilePlayer.Cue
        AudioFindEndOfSong()
    End Sub

    Public Sub Load() Implements iFilePlayer.Load
        ' Picks the BASS add-on by the lower-cased extension; anything other than .wma, .cda or
        ' .flac goes to the core stream loader.
        If _Filename.ToLower(System.Globalization.CultureInfo.CurrentCulture).EndsWith(".wma") Then
            _StreamID = BassWMA.BASS_WMA_StreamCreateFile(0, _Filename, 0, 0, CType(&H200010, BassWMA.WMACreateFile))
        ElseIf _Filename.ToLower(System.Globalization.CultureInfo.CurrentCulture).EndsWith(".cda") Then
            _StreamID = BassCD.BASS_CD_StreamCreateFile(_Filename, CType(&H200010, BassCD.CDStreamCreate))
        ElseIf _Filename.ToLower(System.Globalization.CultureInfo.CurrentCulture).EndsWith(".flac") Then
            _StreamID = BassFlac.BASS_FLAC_StreamCreateFile(0, _Filename, 0, 0, CType(&H220000, Bass.StreamCreateFile))
        Else
            _StreamID = Bass.BASS_StreamCreateFile(0, _Filename, 0, 0, CType(&H220000, Bass.StreamCreateFile))

        End If

        ' A zero handle means the file could not be opened. The error is shown, but Load carries
        ' on and still builds the tempo stream and the graphics.
        If (_StreamID = 0) Then
            If Bass.BASS_ErrorGetCode <> 0 Then
                MsgBox(Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode, Bass.Bass_ErrorCodes)))
            End If
        End If
        ' The tempo stream wraps the decode stream, and its handle is the one used for playback
        ' and returned by StreamID.
        _StreamFX = BassFX.BASS_FX_TempoCreate(_StreamID, 16)
        CDGLoad()

    End Sub
    Public Sub Pause() Implements iFilePlayer.Pause
        ' Toggles the audio: a paused channel resumes and any other state is paused, while the
        ' graphics player receives Pause either way.
        If Bass.BASS_ChannelIsActive(_StreamFX) = Bass.BASS_ACTIVE.BASS_ACTIVE_PAUSED Then
            BB = Bass.BASS_ChannelPlay(_StreamFX, False)
        Else
            BB = Bass.BASS_ChannelPause(_StreamFX)
        End If
        CDGPause()

    End Sub
    Public Sub Play() Implements iFilePlayer.Play
        ' Resuming from pause skips the fade-in, and the paused graphics run on from where they
        ' stopped.
        If Bass.BASS_ChannelIsActive(_StreamFX) = Bass.BASS_ACTIVE.BASS_ACTIVE_PAUSED Then
            If Not IntPlayer Is Nothing Then IntPlayer.Play()
            BB = Bass.BASS_ChannelPlay(_StreamFX, False)
        Else
            ' A fresh start begins at half volume and slides to _StreamVolume over 1000 ms, so at
            ' volume 100 it starts at 50 and reaches 100 after one second. The -1 and -101
            ' arguments leave frequency and pan unchanged.
            Bass.BASS_ChannelSetAttributes(_StreamFX, -1, Me._StreamVolume / 2, -101)
            ' The graphics start and are aligned before the audio starts.
            CDGPlay()
            BB = Bass.BASS_ChannelPlay(_StreamFX, False)
            Me.BB = Me.Bass.BASS_ChannelSlideAttributes(Me._StreamFX, -1, Me._StreamVolume, -101, 1000)
        End If
        ' BB holds the result of the last BASS call, so after a fresh start this tests the slide
        ' rather than the play.
        If BB = False Then
            If Bass.BASS_ErrorGetCode <> 0 Then
                MsgBox(Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode, Bass.Bass_ErrorCodes)))
            End If
        End If
    End Sub
    Public Sub [Stop]() Implements iFilePlayer.Stop
        BB = Bass.BASS_ChannelStop(_StreamFX)
        CDGStop()

    End Sub
    ''' <summary>
    ''' The audio fades over 3000 ms while the graphics stop at once.
    ''' </summary>
    Public Sub StopFade() Implements iFilePlayer.StopFade
        Me.BB = Me.Bass.BASS_ChannelSlideAttributes(Me.StreamFX, -1, -2, -101, 3000)

        CDGStop()

    End Sub

    Public Property Filename() As String Implements iFilePlayer.Filename
        Get
            Return _Filename
        End Get
        Set(ByVal Value As String)
            _Filename = Value
        End Set
    End Property

    Public Property CueIn() As Single Implements iFilePlayer.CueIn
        Get
            Return _CueIn
        End Get
        Set(ByVal Value As Single)
            _CueIn = Value
        End Set
    End Property

    Public Property CueOut() As Single Implements iFilePlayer.CueOut
        Get
            Return _CueOut
        End Get
        Set(ByVal Value As Single)
            _CueOut = Value
        End Set
    End Property
    Public Property AudioKey() As Short Implements iFilePlayer.AudioKey
        Get
            Return _AudioKey
        End Get
        Set(ByVal Value As Short)
            _AudioKey = Value
            ' Applied to the tempo stream at once, so a key only takes effect after Load has
            ' created that stream.
            BB = BassFX.BASS_FX_TempoSet(_StreamFX, _
            -100, _
            -1, _AudioKey)
        End Set
    End Property

    ''' <summary>
    ''' Exposes and replaces the tempo handle, not the decode handle; StreamDecode returns the
    ''' decode handle.
    ''' </summary>
    Public Property StreamID() As Integer Implements iFilePlayer.StreamID
        Get
            Return _StreamFX
        End Get
        Set(ByVal Value As Integer)
            _StreamFX = Value
        End Set
    End Property

    Public ReadOnly Property StreamFX() As Integer
        Get
            Return _StreamFX
        End Get
    End Property

    Public ReadOnly Property StreamDecode() As Integer
        Get
            Return _StreamID
        End Get
    End Property

    Public ReadOnly Property StreamLength() As Single Implements iFilePlayer.StreamLength
        Get
            Try
                ' Length of the decode stream in seconds, rounded to a whole number by CInt;
                ' returns 0 if the call throws.
                Return CInt(Bass.BASS_ChannelBytes2Seconds(_StreamID, Bass.BASS_StreamGetLength(_StreamID)))
            Catch ex As Exception
                Return 0

            End Try

        End Get
    End Property

    Public Property StreamPosition() As Single Implements iFilePlayer.StreamPosition
        Get
            Try
                ' Position in whole seconds, because CInt rounds; returns 0 if the call throws.
                Return CInt(Bass.BASS_ChannelBytes2Seconds(_StreamFX, Bass.BASS_ChannelGetPosition(_StreamID)))
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Single)
            ' The seconds are converted to bytes at the decode stream's rate and then set on the
            ' tempo stream, and the graphics follow.
            BB = Bass.BASS_ChannelSetPosition(_StreamFX, Bass.BASS_ChannelSeconds2Bytes(_StreamID, Value))
            CDGSeek()
        End Set
    End Property

    Public ReadOnly Property StreamState() As iFilePlayer.FilePlayState Implements iFilePlayer.StreamState
        Get
            ' Any status other than paused, playing or stopped is reported as Init.
            Select Case Bass.BASS_ChannelIsActive(_StreamFX)
                Case Bass.BASS_ACTIVE.BASS_ACTIVE_PAUSED
                    Return iFilePlayer.FilePlayState.Paused
                Case Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING
                    Return iFilePlayer.FilePlayState.Running
                Case Bass.BASS_ACTIVE.BASS_ACTIVE_STOPPED
                    Return iFilePlayer.FilePlayState.Stopped
                Case Else
                    Return iFilePlayer.FilePlayState.Init
            End Select
        End Get
    End Property
    Public Property StreamVolume() As Short Implements iFilePlayer.StreamVolume
        Get
            Dim f As Integer = 100
            ' Reads the live volume from the channel and refreshes the cached value that the next
            ' fresh Play fades in to.
            BB = Bass.BASS_ChannelGetAttributes(_StreamFX, 0, f, 0)
            _StreamVolume = f
            Return f
        End Get
        Set(ByVal Value As Short)
            BB = Bass.BASS_ChannelSetAttributes(_StreamFX, -1, Value, -101)
            _StreamVolume = Value
        End Set
    End Property

    Public ReadOnly Property SupportsDSP() As Boolean Implements iFilePlayer.SupportsDSP
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property UsesDirectShow() As Boolean Implements iFilePlayer.UsesDirectShow
        Get
            ' True only while a graphics player exists and is running.
            If IntPlayer IsNot Nothing Then
                If IntPlayer.StreamState = iFilePlayer.FilePlayState.Running Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property

    Public Property VideoOutput() As System.Windows.Forms.Control Implements iFilePlayer.VideoOutput
        Get
            Return _VideoOutput
        End Get
        Set(ByVal value As System.Windows.Forms.Control)
            _VideoOutput = value
        End Set
    End Property

    Public Property VideoPreview() As System.Windows.Forms.Control Implements iFilePlayer.VideoPreview
        Get
            Return _VideoPreview
        End Get
        Set(ByVal value As System.Windows.Forms.Control)
            _VideoPreview = value
        End Set
    End Property

    Public Sub New(ByVal initBass As Boolean)
        Me.Bass = New Bass
        Me.BassFX = New BassFX
        Me.BassWMA = New BassWMA
        Me.BassCD = New BassCD
        Me.BassFlac = New BassFlac

        ' True initialises device 1 at 44100 Hz and starts output. With False, which
        ' FilePlayerFactory passes, BASS must already be initialised, for example by
        ' FilePlayerFactory.InitBass.
        If initBass Then
            DidInit = True
            BB = Me.Bass.BASS_Init(1, 44100, 0, 0, 0)
            BB = Me.Bass.BASS_Start
        End If
    End Sub

End Class
