Imports Un4seen.BassLib21
Imports System.Drawing.Drawing2D
Imports System.Threading

''' <summary>
''' Draws a 1024-bin FFT bar graph with two stereo oscilloscope traces on one bitmap, redrawn on
''' a background thread; copies of it are pushed to the preview and output picture boxes.
''' </summary>
Public Class VisSpectScope
    Inherits VisualizationBase

    Private _thSubThread As Thread
    ''' <summary>
    ''' Field initializers run after the base constructor, so these take the base defaults (350
    ''' x 270). Changing VisualWidth or VisualHeight later never resizes the bitmap.
    ''' </summary>
    Dim GraphWidth As Integer = VisualWidth
    Dim GraphHeight As Integer = VisualHeight

    Dim bit As New Bitmap(GraphWidth, GraphHeight)
    Dim graph As Graphics = Graphics.FromImage(bit)
    Protected Bass As New Bass

    Dim BB As Bass.BassBool 'For testing the results of Bass calls.
    ''' <summary>
    ''' Y is shared. The FFT bars and both scope traces each overwrite it, so no value carries
    ''' from one drawing step to the next.
    ''' </summary>
    Dim Y As Integer = 0 'Model values used to create emulating amplitudes by "bouncing".
    Dim PeakLeft As Integer = 0
    Dim PeakRight As Integer = 0

    Private _Description As String = "Spectrum and Scope"
    Public Overrides ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property

    Private Sub DrawRedFFT()
        Dim z As Pen = New Pen(Color.Red, 5) 'Pen for drawing the FFT bars.
        Dim zb As Pen = New Pen(Color.Yellow, 5) 'Pen for drawing the FFT "bouncers".
        Dim x As Integer
        Dim fftbuffer(1023) As Single
        Const fftBandWidth As Integer = 8

        If Bass.BASS_ChannelIsActive(StreamID) = Un4seen.BassLib21.Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING Then
            Bass.BASS_ChannelGetData(StreamID, fftbuffer(0), &H80000001) 'Put FFT data into array.
            ' One bar every 8 px, read from bin x + 1. At width 350 that gives 44 bars using
            ' bins up to 345, so the 1024-slot buffer must stay larger than GraphWidth + 1.
            For x = 0 To GraphWidth Step fftBandWidth
                ' The square root lifts quiet bins. For example, 0.01 becomes 0.1 * 3 * 270 =
                ' 81 px, and any value of 1/9 or more reaches the full height.
                Y = (Sqrt(fftbuffer(x + 1)) * 3 * GraphHeight) 'Magnitude of FFT bar.
                If Y > GraphHeight Then
                    Y = GraphHeight 'Cut off if the magnitude is greater than the height of the visual.
                End If
                graph.DrawLine(z, x + 2, GraphHeight, x + 2, GraphHeight - Y) 'Draw the block for the frequency.
                graph.DrawLine(zb, x + 2, GraphHeight - Y, x + 2, GraphHeight - Y - 2) 'Draw the small "bouncer" above bar.
            Next
            Try
                fftbuffer = Nothing
                z.Dispose()
                zb.Dispose()
            Catch ex As Exception

            Finally
                z = Nothing
                zb = Nothing
            End Try
        Else
            z.Dispose()
            zb.Dispose()
        End If
    End Sub

    Private Sub DrawHorizontalLevels()
        Dim z As Pen = New Pen(Color.Azure, 2)
        Dim zb As Pen = New Pen(Color.BlueViolet, 2)
        Dim buffer(GraphWidth * 3) As Single
        Dim Level As Integer = 0
        Dim LeftLevel As Integer = 0
        Dim RightLevel As Integer = 0
        Dim hRight As Integer
        Dim vRight As Integer
        Dim v As Integer = 10
        Dim vBottom As Integer
        Dim rectGradient As Rectangle

        hRight = GraphWidth - 140
        vBottom = GraphHeight - 20
        vRight = GraphWidth - 140

        Level = Math.Max(Bass.BASS_ChannelGetLevel(StreamID), 0)
        ' BASS_ChannelGetLevel packs the left level in the low word and the right in the high
        ' word, each 0..32768. Dividing by 256 maps that onto the 128 px gauge, so 16384
        ' becomes 64 px. A channel that is not playing returns -1, taken as silence.
        LeftLevel = Bass.GetLoWord(Level) / 256
        RightLevel = Bass.GetHiWord(Level) / 256

        If LeftLevel > RightLevel Then
            Level = LeftLevel
        Else : Level = RightLevel
        End If

        ' Peak markers are kept in fields so they last across frames. They jump up to a new
        ' level and otherwise fall 1 px per frame.
        If PeakLeft < LeftLevel Then
            PeakLeft = LeftLevel
        Else : PeakLeft -= 1
        End If

        If PeakRight < RightLevel Then
            PeakRight = RightLevel
        Else : PeakRight -= 1
        End If

        rectGradient = New Rectangle(hRight + 1, v + 1, 128, 8)

        Dim linGrBrush As LinearGradientBrush = _
        New LinearGradientBrush(rectGradient, Color.Lime, Color.Red, LinearGradientMode.Horizontal)

        ' Each gauge has a white frame, a full gradient, then black over the part right of the
        ' level. At width 350 it spans x 210..340.
        graph.FillRectangle(Brushes.White, hRight, v, 130, 10)
        graph.FillRectangle(linGrBrush, hRight + 1, v + 1, 128, 8)
        graph.FillRectangle(Brushes.Black, hRight + 1 + LeftLevel, v + 1, 128 - LeftLevel, 8)
        graph.FillRectangle(Brushes.Pink, hRight + 1 + PeakLeft, v + 1, 2, 8)

        graph.FillRectangle(Brushes.White, vRight, vBottom, 130, 10)
        graph.FillRectangle(linGrBrush, vRight + 1, vBottom + 1, 128, 8)
        graph.FillRectangle(Brushes.Black, vRight + 1 + RightLevel, vBottom + 1, 128 - RightLevel, 8)
        graph.FillRectangle(Brushes.Pink, vRight + 1 + PeakRight, vBottom + 1, 2, 8)
        Try
            linGrBrush.Dispose()
            z.Dispose()
            zb.Dispose()
        Catch ex As Exception

        Finally
            linGrBrush = Nothing
            z = Nothing
            zb = Nothing
        End Try
    End Sub

    Private Sub DrawLevelCircle()
        Dim z As Pen = New Pen(Color.Green, 2)
        Dim buffer(1023) As Single
        Dim vcRight As Integer = 0
        Dim pRight As Integer = 0
        Dim Rnd As New Random(Now.Millisecond)
        ' Dividing 0..32768 by 128 and subtracting 1 gives 0..255, which fits the alpha
        ' channel. The clamp covers silence, which would give -1. The -1 of a channel that is not
        ' playing is taken as silence.
        pRight = CInt(Bass.GetLoWord(Math.Max(Bass.BASS_ChannelGetLevel(StreamID), 0)) / 128) - 1
        If pRight < 0 Then pRight = 0
        z.Color = Color.FromArgb(pRight, Rnd.Next(50, 255), Rnd.Next(50, 255), Rnd.Next(50, 255))
        z.Width = CInt(pRight / 14)
        graph.DrawEllipse(z, CInt(GraphWidth / 2 - pRight / 2), CInt(GraphHeight / 2 - pRight / 2), pRight, pRight)
        Try
            buffer = Nothing
            z.Dispose()
        Catch ex As Exception

        Finally
            z = Nothing
        End Try
    End Sub

    Private Sub DrawSideBySideScopes()
        Dim z As Pen = New Pen(Color.White, 2)
        Dim Val1 As Integer
        Dim Val2 As Integer
        Dim buffer(GraphWidth * 2) As Short
        Dim FirstPace As Boolean = False
        Dim pRight As Integer = 0
        Dim Rnd As New Random(Now.Millisecond)
        ' BASS returns -1 on error, and then the loop below does not run. Otherwise numRead is
        ' the byte count, numRead / 2 samples.
        Dim numRead As Integer = Bass.BASS_ChannelGetData(StreamID, buffer(0), GraphWidth * 2)

        For i As Integer = 0 To numRead \ 2 - 1
            ' Samples alternate. For a stereo stream the even ones go to the upper trace and
            ' the odd ones to the lower.
            FirstPace = Not FirstPace

            pRight = CInt(Bass.GetLoWord(Math.Max(Bass.BASS_ChannelGetLevel(StreamID), 0)) / 128) - 1
            If pRight < 0 Then pRight = 0
            z.Color = Color.FromArgb(pRight, Rnd.Next(50, 255), Rnd.Next(50, 255), Rnd.Next(50, 255))
            z.Width = CInt(pRight / 14)
            If FirstPace Then
                ' Maps -32768..32767 onto 0..GraphHeight/2. A silent sample (0) lands about 67
                ' px down at height 270.
                Val1 = ((buffer(i) + 32768) / 65535) * (GraphHeight / 2)
                Val2 = (GraphWidth * i * 2) / numRead

                ' At height 270 the upper trace starts at 22 and spans 22..157.
                Y = CInt(GraphHeight / 4 / 2) - 12
                graph.DrawLine(z, Val2, Y + Val1, Val2 + 2, Y + (Val1) + 2)
            Else
                Val1 = ((buffer(i) + 32768) / 65535) * (GraphHeight / 2)
                Val2 = (GraphWidth * i * 2) / numRead
                ' At height 270 the lower trace starts at 125 and spans 125..260, inside the
                ' bitmap.
                Y = CInt((GraphHeight / 4 * 2) - (GraphHeight / 4 / 2)) + 24
                graph.DrawLine(z, Val2, Y + (Val1), Val2 + 2, Y + (Val1) + 2)
            End If
        Next
        Try
            z.Dispose()
        Catch ex As Exception

        Finally
            z = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Each box gets its own copy of the bitmap. Each assignment has its own Try, so a failure on
    ''' the preview still lets the output update.
    ''' </summary>
    Private Sub RenderOutput()
        Try
            If VideoPreview IsNot Nothing Then
                ShowFrame(CType(VideoPreview, PictureBox), bit)
            End If
        Catch ex As Exception

        End Try
        Try
            If VideoOutput IsNot Nothing Then
                ShowFrame(CType(VideoOutput, PictureBox), bit)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Function Sqrt(ByVal num As Double) As Double
        Return Math.Pow(num, 0.5)
    End Function

    Public Overrides Sub Render()
        If VideoPreview Is Nothing And VideoOutput Is Nothing Then Exit Sub

        graph.SmoothingMode = SmoothingMode.HighSpeed
        ' Bars are drawn first, so the scope traces appear on top of them.
        graph.Clear(Color.Black)

        DrawRedFFT()
        DrawSideBySideScopes()

        RenderOutput()
    End Sub

    Public Overrides Sub Start()
        If _thSubThread Is Nothing Then
            ' Runs the base render loop on a background thread so it never holds the process
            ' open. A second Start while running does nothing.
            _thSubThread = New Thread(AddressOf MyBase.Start)
            _thSubThread.Name = "Visualization Thread"
            _thSubThread.IsBackground = True
            _thSubThread.Start()
        End If
    End Sub

    Public Overrides Sub [Stop]()
        If _thSubThread IsNot Nothing Then
            ' Sets the cancel flag, then waits for the loop to finish its last sleep or frame.
            MyBase.[Stop]()
            While Not _thSubThread.Join(10)
                Debug.WriteLine("DetectCuePoints() Stop: " & Environment.TickCount.ToString)
            End While
            _thSubThread = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Throws NullReferenceException before Start or after Stop, because the thread field is
    ''' then Nothing.
    ''' </summary>
    Public Function GetInternalThreadState() As System.Threading.ThreadState
        Return _thSubThread.ThreadState
    End Function

End Class

Public Class VisThread
    Inherits VisSpectScope

    Private _thSubThread As Thread
    Public Overrides Sub Start()
        If _thSubThread Is Nothing Then
            ' This thread only runs VisSpectScope.Start, which starts the loop thread and
            ' returns at once.
            _thSubThread = New Thread(AddressOf MyBase.Start)
            _thSubThread.Name = "Visualization Thread"
            _thSubThread.IsBackground = True
            _thSubThread.Start()
        End If
    End Sub

    Public Overrides Sub [Stop]()
        If _thSubThread IsNot Nothing Then
            MyBase.Stop()
            While _thSubThread.ThreadState = System.Threading.ThreadState.AbortRequested
                Debug.WriteLine("DetectCuePoints() Stop: " & Environment.TickCount.ToString)
            End While
            _thSubThread = Nothing
        End If
    End Sub

    Public Function GetInternalThreadState() As System.Threading.ThreadState
        Return _thSubThread.ThreadState
    End Function

End Class
