Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Runtime.InteropServices
Imports DShowNET
Imports System.Diagnostics
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.Security.Cryptography
Imports System.IO
Imports System.Threading

''' <summary>
''' Plays one file through a DirectShow filter graph and draws any video into the VideoOutput
''' control. Load builds the graph, Play runs it, and Stop or Close releases it.
''' </summary>
Public Class VideoPlayer
    Implements iFilePlayer

#Region " Class Declarations "

    'state program is in
    Private Enum ePlayState
        ''' <summary>
        ''' StreamState casts this enum to iFilePlayer.FilePlayState by numeric value, so the
        ''' order of these members must match that enum.
        ''' </summary>
        Init
        Stopped
        Paused
        Running
    End Enum

    Private Enum eClipType
        None
        AudioVideo
        VideoOnly
        AudioOnly
    End Enum

#End Region

#Region " State Variables "

    ' controls and dialogs
    Private WithEvents _VideoPreview As Control ' window to draw video/set capture area
    Private WithEvents _VideoOutput As Control ' window to draw video during playback

    Private _thSubThread As System.Threading.Thread

    Private _CueIn As Single = 0
    Private _CueOut As Single = 1

    ' state variables
    Private clipFile As String                  ' input video file

    Private firstActive As Boolean              ' Is this the first time we've become active?
    Private clipType As eClipType               ' audio and/or video?
    Private playState As ePlayState = ePlayState.Init  ' playing, paused, stopped?
    Private fullScreen As Boolean               ' play fullscreen?

    ' DirectShow interfaces
    Private graphBuilder As IGraphBuilder
    Private mediaCtrl As IMediaControl
    Private mediaEvt As IMediaEventEx
    Private mediaSeek As IMediaSeeking
    Private mediaPos As IMediaPosition
    Private videoWin As IVideoWindow
    Private basicVideo As IBasicVideo2
    Private videoStep As IVideoFrameStep
    Private basicAudio As IBasicAudio

    Private savedVolume As Integer = -5000      ' used for video muting (negative is audible)

    ' Window to supress the ActiveMovie Window
    Private drainWin As IntPtr

    ' Non-dialog custom window messages
    Private Const WM_GRAPHNOTIFY As Integer = &H8001

    ' Window styles for the player (video overlap)
    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_CLIPCHILDREN As Integer = &H2000000
    Private Const WS_CLIPSIBLINGS As Integer = &H4000000

    ' file and pin filters
    Private Const clipFileFilters As String = _
        "Video Files (wmv asf avi qt mov mpg mpeg m1v)" & _
        "|*.asf;*.wmv;*.avi;*.qt;*.mov;*.mpg;*.mpeg;*.m1v" & _
        "|Audio files (wav mpa mp2 mp3 au aif aiff snd)" & _
        "|*.wav;*.mpa;*.mp2;*.mp3;*.au;*.aif;*.aiff;*.snd" & _
        "|MIDI Files (mid midi rmi)|*.mid;*.midi;*.rmi" & _
        "|Image Files (jpg bmp gif tga)|*.jpg;*.bmp;*.gif;*.tga" & _
        "|All Files (*.*)|*.*"

    ' timer objects
    Private objTimer As System.Threading.Timer
    Private tcb As TimerCallback

    ''' <summary>
    ''' Fade counter on the 0–100 StreamVolume scale. TimerMethod lowers it by 5 on each tick.
    ''' </summary>
    Private CurrentVolume As Int16 = 100


#End Region

#Region " Private Methods "

    Private Sub pStopFade()
        ' Lowers the volume in steps of 10, pausing 20 ms after each step, and blocks the
        ' caller while it does so. From 100 that is 11 steps, about 220 ms, ending at 0
        ' (-10000).
        For i As Int32 = StreamVolume To 0 Step -10
            If Not basicAudio Is Nothing Then
                basicAudio.put_Volume((i * 100) - 10000)
            End If
            Thread.Sleep(20)
        Next

        ' Stop already releases the graph, so Close finds nothing left to release.
        [Stop]()
        Close()
    End Sub

    '        Start clip playing
    '
    '        It's okay to rerun a graph that's stopped or paused
    ' =================================================================================
    '       Start playing clip from clip file
    ' =================================================================================
    Private Function PlayClip() As Boolean
        ' Does the same as Load, then runs the graph.
        Try
            ' Clean up any previous playing
            CloseInterfaces()

            ' Re-get DirectShow interfaces and re-render input file
            If Not GetInterfaces() Then
                Return False
            End If

            ' Have the graph builder construct its the appropriate graph automatically
            CheckClipType()
            If clipType = eClipType.None Then
                Return False
            End If

            Dim hr As Int32 = 0

            ' Graph events are posted to VideoOutput as WM_GRAPHNOTIFY, so VideoOutput must be
            ' set before loading.
            hr = mediaEvt.SetNotifyWindow(_VideoOutput.Handle, WM_GRAPHNOTIFY, IntPtr.Zero)

            If clipType = eClipType.AudioVideo OrElse clipType = eClipType.VideoOnly Then
                videoWin.put_Owner(_VideoOutput.Handle)
                videoWin.put_WindowStyle(WS_CHILD Or WS_CLIPCHILDREN Or WS_CLIPSIBLINGS)
                InitVideoWindow(1, 1)

                ' Let the user control audio volume
                basicAudio.put_Volume(0)

                ' Determine if video can be frame stepped (have to do this
                ' here because it does not happen automatically!)
                GetFrameStepInterface()
            Else
                ' Start off with something valid so save/restore state works
                InitPlayerWindow()
            End If ' VideoOnly

            ' Start the graph running;
            hr = mediaCtrl.Run()
            ' Any non-negative HRESULT counts as started, including S_FALSE, where the graph
            ' is still changing state.
            If hr >= 0 Then
                playState = ePlayState.Running
            End If

            Return hr >= 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' =================================================================================
    '       Start playing loaded video stream
    ' =================================================================================
    Private Function PlayClipNoLoad() As Boolean
        Dim hr As Int32 = 0

        Try
            ' Start the graph running;
            hr = mediaCtrl.Run()
            If hr >= 0 Then
                playState = ePlayState.Running
            End If
            ' Needs a graph from Load. If mediaCtrl is Nothing, the exception is caught and
            ' reported in a message box.
            Return hr >= 0
        Catch ex As Exception
            MsgBox("Could not start clip." & vbCrLf & ex.ToString)
            Return False
        End Try
    End Function

    ' =================================================================================
    '       Acquire required  interfaces for the DirectShow object. Release
    '       any and/or all COM objects on exit
    ' =================================================================================
    Private Function GetInterfaces() As Boolean
        Dim t As Type = Nothing
        Dim o As Object = Nothing

        Try
            ' Get DirectShow interfaces
            Debug.WriteLine("Getting DirectShow interfaces")

            ' Get type for filter graph
            t = GetType(FilterGraph)
            If t Is Nothing Then
                Throw New System.NotSupportedException("DirectX (8.1 or higher) not installed?")
            End If

            ' Create instance of filter graph
            o = Activator.CreateInstance(t)

            ' Cast it to a IGraphBuilder
            graphBuilder = CType(o, IGraphBuilder)
            ' o is cleared right after a successful cast. The Finally block then releases the
            ' graph only if the cast failed, and never releases the RCW now held in
            ' graphBuilder.
            o = Nothing

            Debug.WriteLine("Rendering clip")
            Dim hr As Integer = graphBuilder.RenderFile(clipFile, Nothing)
            ' Turns a failed RenderFile into an exception, so the Catch reports it and the
            ' method returns False.
            If hr < 0 Then
                Marshal.ThrowExceptionForHR(hr)
            End If

            ' For .cdg and .cda files, these three filters are removed by name after
            ' rendering, so this graph does not render audio through them. Each one is removed
            ' only when FindFilterByName finds it and returns S_OK (0).
            If Path.GetExtension(clipFile).ToLower(System.Globalization.CultureInfo.CurrentCulture) = ".cdg" Or Path.GetExtension(clipFile).ToLower(System.Globalization.CultureInfo.CurrentCulture) = ".cda" Then
                Dim ds As IBaseFilter
                Dim mp3Decoder As IBaseFilter
                Dim Splitter As IBaseFilter

                If graphBuilder.FindFilterByName("Default DirectSound Device", ds) = 0 Then
                    graphBuilder.RemoveFilter(ds)
                End If

                ds = Nothing

                If graphBuilder.FindFilterByName("MPEG Layer-3 Decoder", mp3Decoder) = 0 Then
                    graphBuilder.RemoveFilter(mp3Decoder)
                End If

                mp3Decoder = Nothing

                If graphBuilder.FindFilterByName("MPEG-I Stream Splitter", Splitter) = 0 Then
                    graphBuilder.RemoveFilter(Splitter)
                End If

                Splitter = Nothing
            End If

            ' Get the media interfaces. Shouldn't need to check
            ' hr, but will just to be sure.
            mediaCtrl = CType(graphBuilder, IMediaControl)
            ' Each cast queries the same COM object for another interface. If the graph lacks
            ' one, the cast throws InvalidCastException, and the load is treated as failed.
            mediaEvt = CType(graphBuilder, IMediaEventEx)
            mediaSeek = CType(graphBuilder, IMediaSeeking)
            mediaPos = CType(graphBuilder, IMediaPosition)
            videoWin = CType(graphBuilder, IVideoWindow)
            basicVideo = CType(graphBuilder, IBasicVideo2)
            basicAudio = CType(graphBuilder, IBasicAudio)

            Return True
        Catch ex As Exception
            MsgBox("Could not get interfaces" & _
                vbCrLf & ex.Message, MsgBoxStyle.Critical, "DirectShow.NET")
            Return False
        Finally
            ' Release COM objects on error or exit. Note that on exit, 
            ' the four media interfaces cached in the form are still active and valid 
            If Not (o Is Nothing) Then Marshal.ReleaseComObject(o)
            o = Nothing
        End Try
    End Function

    ' =================================================================================
    '           Gets the optional video step interface. Must be called after the
    '           mediaCtrl has been initialized. We do not use COM Release() calls
    '           on this media interface: the VideoStep property is only set
    '           to NULL
    ' =================================================================================
    Private Function GetFrameStepInterface() As Boolean
        Dim hr As Integer = 0

        ' Get the frame step interface, if supported
        videoStep = CType(graphBuilder, IVideoFrameStep)
        If videoStep Is Nothing Then
            Return False
        End If

        ' Check if this decoder can step
        hr = videoStep.CanStep(0, Nothing)
        ' Only an S_OK result keeps videoStep set. Any other result leaves frame stepping
        ' unavailable.
        If Not (hr = 0) Then
            ' canStep returns S_OK (0) on success with false for no
            ' step support, not an error code.
            videoStep = Nothing
            Return False
        End If

        Return True
    End Function

    ' =================================================================================
    '       Determine if clip is audio or video or both as support and seeking
    '       commands are different for each type.
    ' =================================================================================
    ' Check the type of clip (video, audio, etc)
    Private Sub CheckClipType()
        'ya gotta have sound
        If basicAudio Is Nothing Then
            clipType = eClipType.None
        Else
            clipType = eClipType.AudioOnly
        End If

        ' If no video then no need to continue
        If videoWin Is Nothing OrElse basicVideo Is Nothing Then
            Exit Sub
        End If

        ' are we removing the video stuff?
        Dim hr As Integer = 0
        Dim lVisible As Integer
        ' get_Visible fails when no video renderer is connected, so a failure here keeps the
        ' clip AudioOnly.
        hr = videoWin.get_Visible(lVisible)
        If hr < 0 Then
            Exit Sub
        End If
        If basicAudio Is Nothing Then
            clipType = eClipType.VideoOnly
        Else
            clipType = eClipType.AudioVideo
        End If
    End Sub

    ' =================================================================================
    '       Deterimine the natural size of the video and resize the video window
    '       to match (this also centers it within our form window). Will get the
    '       raw base size of the video but double it into the window if it's smaller 
    '       than 1/4 screen size (e.g. true for 320x200 and 320x240 clips)
    ' =================================================================================
    ' Initialize the movie window size
    Private Function InitVideoWindow(ByVal multiplier As Integer, ByVal divider As Integer) As Boolean
        If basicVideo Is Nothing Then
            Return False
        End If

        Dim hr As Integer = 0
        Dim Height As Integer = 0
        Dim Width As Integer = 0

        ' Get the video's natural size
        hr = basicVideo.GetVideoSize(Width, Height)

        ' Returns True even when the size cannot be read or is under 16 pixels, so callers
        ' never treat an unknown size as a failure. The window is resized only for real sizes.
        If Not (hr = 0) Then
            Return True
        End If

        ' Consider filters that stretch the video
        If Height < 16 OrElse Width < 16 Then
            Return True
        End If

        Width = CInt((Width * multiplier) / divider)
        Height = CInt((Height * multiplier) / divider)

        ' Resize the video window accordingly
        ResizeVideoWindow()
        Return True
    End Function

    ' =================================================================================
    '       Give the filter graph a small dimension to start with
    ' =================================================================================
    ' Basic player size
    Private Function InitPlayerWindow() As Boolean
        Return True
    End Function

    ' =================================================================================
    '       Resize the video window to fill the entire client area
    '       This is called from the window's Geometry property function, 
    '       MainForm_Resize (a window callback specified via the WM_SIZE 
    '       window message), and InitVideoWindow after determining the  
    '       default video (clip) size.
    ' =================================================================================
    ' Resize video output window to maximum allowed
    Private Sub ResizeVideoWindow()
        If videoWin Is Nothing Then
            Exit Sub
        End If

        Dim hr As Integer = 0

        ' Position video window in client rect of main application window
        Dim rc As Rectangle = Me._VideoOutput.ClientRectangle
        ' SetWindowPosition takes a width and a height, not right and bottom. Passing Right
        ' and Bottom works only because ClientRectangle always starts at 0,0.
        hr = videoWin.SetWindowPosition(0, 0, rc.Right, rc.Bottom)
    End Sub

    ' =================================================================================
    '       Release the DirectShow interfaces used for playing this file. Do not invoke
    '       on exit if unless the DirectShow interfaces were acquired successfully or
    '       an unhandled exception (access violation) will be reported by DirectX. This 
    '       routine invoked from GetInterfaces() to release the interfaces for the current 
    '       media file and and is called from StopClip on exit.
    ' =================================================================================
    ' Cleanup DirectShow interfaces
    Private Sub CloseInterfaces()
        ' Errors are swallowed. If a step throws, the fields after it are left set and
        ' playState is not reset.
        Try
            Debug.WriteLine("Releasing DirectShow interfaces")
            Dim hr As Integer = 0

            ' Relinquish ownership
            If Not (mediaCtrl Is Nothing) Then
                ' Stop the graph and media control thread
                hr = mediaCtrl.StopWhenReady()
                mediaCtrl = Nothing
            End If

            playState = ePlayState.Stopped

            If Not (mediaEvt Is Nothing) Then
                ' Break link between media event handler and window
                hr = mediaEvt.SetNotifyWindow(IntPtr.Zero, WM_GRAPHNOTIFY, IntPtr.Zero)
                mediaEvt = Nothing
            End If

            If Not (videoWin Is Nothing) Then
                ' Relinquish ownership (IMPORTANT!) after hiding video window
                hr = videoWin.put_Visible(0)
                hr = videoWin.put_Owner(IntPtr.Zero)
                videoWin = Nothing
            End If

            ' These fields all refer to the same RCW as graphBuilder, so clearing them is
            ' enough. Only graphBuilder is passed to ReleaseComObject.
            mediaSeek = Nothing
            mediaPos = Nothing
            basicVideo = Nothing
            videoStep = Nothing
            basicAudio = Nothing

            ' Release and zero DirectShow interfaces
            If Not (graphBuilder Is Nothing) AndAlso Marshal.IsComObject(graphBuilder) Then Marshal.ReleaseComObject(graphBuilder)
            graphBuilder = Nothing

            ' No current media state
            playState = ePlayState.Init
        Catch ex As Exception
            ' Trap illegal cross-thread calls if they occur
        End Try
    End Sub


    ' =================================================================================
    '       VideoOutput window resize event handler
    '
    '       It's simpler to do an override of WM_SIZE here
    ' =================================================================================
    ' Screen resize
    Private Sub _VideoOutput_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles _VideoOutput.Resize
        ' Relocate the video renderer when window is resized
        ResizeVideoWindow()
    End Sub

#End Region

#Region " Public Methods "

    Public Sub Close() Implements iFilePlayer.Close
        ' Same as Stop: releases the whole graph, and Load is needed before playing again.
        CloseInterfaces()
    End Sub

    Public Sub Cue() Implements iFilePlayer.Cue
        ' IMediaPosition works in seconds, so this seeks to the start of the clip.
        StreamPosition = 0
    End Sub

    Public Sub Load() Implements iFilePlayer.Load
        ' Like PlayClip, but does not run the graph. Every error is swallowed, so check
        ' StreamState or StreamLength to see whether loading worked.
        Try
            ' Clean up any previous playing
            CloseInterfaces()

            ' Re-get DirectShow interfaces and re-render input file
            If Not GetInterfaces() Then
                Exit Sub
            End If

            ' Have the graph builder construct its the appropriate graph automatically
            CheckClipType()

            Dim hr As Int32 = 0

            hr = mediaEvt.SetNotifyWindow(_VideoOutput.Handle, WM_GRAPHNOTIFY, IntPtr.Zero)

            If clipType = eClipType.AudioVideo OrElse clipType = eClipType.VideoOnly Then
                videoWin.put_Owner(_VideoOutput.Handle)
                videoWin.put_WindowStyle(WS_CHILD Or WS_CLIPCHILDREN Or WS_CLIPSIBLINGS)
                InitVideoWindow(1, 1)

                ' Let the user control audio volume
                basicAudio.put_Volume(0)

                ' Determine if video can be frame stepped (have to do this
                ' here because it does not happen automatically!)
                GetFrameStepInterface()
            Else
                ' Start off with something valid so save/restore state works
                InitPlayerWindow()
            End If ' VideoOnly

        Catch ex As Exception
        End Try

    End Sub

    ' =================================================================================
    '       Handle pause/restart of file playing. If already paused then
    '       restart. Easiest of all!
    '       This is invoked by both the Pause button and the Video menu
    ' =================================================================================
    ' Handle pause button
    Public Sub Pause() Implements iFilePlayer.Pause
        ' Needs a graph from Load. After Stop or Close, mediaCtrl is Nothing. Any state other
        ' than Running runs the graph.
        If playState = ePlayState.Running Then
            ' Pause the graph
            mediaCtrl.Pause()
            playState = ePlayState.Paused
        ElseIf playState = ePlayState.Paused Then
            ' Resume graph from a pause, you run it!
            mediaCtrl.Run()
            playState = ePlayState.Running
        Else
            mediaCtrl.Run()
            playState = ePlayState.Running
        End If
    End Sub

    Public Sub Play() Implements iFilePlayer.Play
        ' Does not load the file. Load must have succeeded first, or PlayClipNoLoad reports an
        ' error.
        If clipFile = "" Then
            Throw New Exception("Filename not specified")
        Else
            PlayClipNoLoad()
        End If
    End Sub

    Public Sub [Stop]() Implements iFilePlayer.Stop
        ' Stop releases the graph rather than rewinding it, so Play afterwards needs another
        ' Load.
        CloseInterfaces()
    End Sub

    Public Sub StopFade() Implements iFilePlayer.StopFade
        StartFadeTimer()
    End Sub

#End Region

#Region " Public properties "

    Public Property Filename() As String Implements iFilePlayer.Filename
        Get
            Return clipFile
        End Get
        Set(ByVal Value As String)
            clipFile = Value
        End Set
    End Property

    Public Property AudioKey() As Int16 Implements iFilePlayer.AudioKey
        Get
            Return 0
        End Get
        Set(ByVal Value As Int16)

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

    Public Property StreamID() As Int32 Implements iFilePlayer.StreamID
        Get
            Return 0
        End Get
        Set(ByVal Value As Int32)

        End Set
    End Property

    Public ReadOnly Property StreamLength() As Single Implements iFilePlayer.StreamLength
        Get
            ' Duration is in seconds. Without a graph, the exception is caught and 0 is
            ' returned.
            Dim value As Double = 0
            Try
                mediaPos.get_Duration(value)
            Catch ex As Exception
            End Try
            Return CSng(value)
        End Get
    End Property

    Public Property StreamPosition() As Single Implements iFilePlayer.StreamPosition
        Get
            Dim value As Double = 0
            Try
                ' Position is in seconds. Without a graph, reads return 0 and writes are
                ' ignored.
                mediaPos.get_CurrentPosition(value)
            Catch ex As Exception
            End Try
            Return CSng(value)

        End Get
        Set(ByVal Value As Single)
            Try
                mediaPos.put_CurrentPosition(Value)
            Catch ex As Exception
            End Try

        End Set
    End Property

    Public ReadOnly Property StreamState() As iFilePlayer.FilePlayState Implements iFilePlayer.StreamState
        Get
            ' Maps by numeric value, following the order of ePlayState.
            Return CType(playState, iFilePlayer.FilePlayState)
        End Get
    End Property

    Public Property StreamVolume() As Int16 Implements iFilePlayer.StreamVolume
        Get
            Dim value As Integer = 100

            Try
                ' Reverses the mapping used by the setter: -5000 gives 50 and 0 gives 100.
                basicAudio.get_Volume(value)
            Catch ex As Exception
            End Try

            Return CType((value / 100) + 100, Int16)

        End Get
        Set(ByVal Value As Int16)
            Try
                If Not basicAudio Is Nothing Then
                    ' Maps 0–100 onto the DirectShow range, in hundredths of a decibel. 100
                    ' gives 0 (full), 50 gives -5000 and 0 gives -10000 (silent).
                    basicAudio.put_Volume((Value * 100) - 10000)
                End If
            Catch ex As Exception
            End Try

        End Set
    End Property

    Public ReadOnly Property SupportsDSP() As Boolean Implements iFilePlayer.SupportsDSP
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property UsesDirectShow() As Boolean Implements iFilePlayer.UsesDirectShow
        Get
            Return True
        End Get
    End Property

    Public Property VideoOutput() As System.Windows.Forms.Control Implements iFilePlayer.VideoOutput
        Get
            Return _VideoOutput
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            _VideoOutput = Value
        End Set
    End Property

    Public Property VideoPreview() As System.Windows.Forms.Control Implements iFilePlayer.VideoPreview
        Get
            Return _VideoPreview
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            _VideoPreview = Value
        End Set
    End Property

#End Region

#Region " Timer code "

    Public Sub StartFadeTimer()
        ' Each fade counts down from full volume again.
        CurrentVolume = 100
        tcb = AddressOf TimerMethod
        ' The first tick comes 400 ms after this call, then one every 400 ms on a thread-pool
        ' thread. The fade and the Stop that ends it therefore run off the UI thread.
        objTimer = New System.Threading.Timer(tcb, 69, TimeSpan.FromMilliseconds(400), TimeSpan.FromMilliseconds(400))
    End Sub

    ' companion to above
    Private Sub KillTimer()
        Try
            ' Disposing from inside the timer's own callback is allowed. A tick that is
            ' already running still finishes.
            objTimer.Dispose()
        Catch ex As Exception
        Finally
            objTimer = Nothing
            tcb = Nothing
        End Try
    End Sub

    ' all we do here is countdown the remaining volume
    Private Sub TimerMethod(ByVal state As Object)

        ' Starting from 100, it takes 20 ticks, about 8 s, to reach 0. The last tick sets the
        ' volume to 0, then stops.
        CurrentVolume -= 5
        If CurrentVolume > -1 Then
            StreamVolume = CurrentVolume
        End If

        ' Stopping before killing the timer means the graph is already released if a later
        ' tick still runs.
        If CurrentVolume <= 0 Then
            [Stop]()
            KillTimer()
        End If

    End Sub

#End Region

End Class
