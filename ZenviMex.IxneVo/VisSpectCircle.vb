' Draws audio visualization frames from a BASS stream. Render clears a field bitmap to black,
' draws a mirrored spectrum and a circle sized by the left level, then passes the bitmap to the
' preview and output picture boxes. The bitmap and its Graphics are created once at VisualWidth by
' VisualHeight and redrawn every frame, so drawing must follow the order clear, draw, output.
' Start runs the base Start on a background thread, once until Stop ends that thread and clears
' the reference.
Option Strict On

Imports System.Threading
Imports System.Diagnostics
Imports System.Drawing.Imaging
Imports Un4seen.BassLib21
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Public Class VisSpectCircle
    Inherits VisualizationBase

    ''' <summary>
    ''' Nothing while stopped. Start checks it to avoid launching a second thread, and
    ''' GetInternalThreadState needs it set.
    ''' </summary>
    Private _thSubThread As Thread
    Private GraphWidth As Integer = VisualWidth
    Private GraphHeight As Integer = VisualHeight
    ''' <summary>
    ''' Sized once from the base dimensions when the object is built; later frames draw into this
    ''' same bitmap.
    ''' </summary>
    Private bit As New Bitmap(GraphWidth, GraphHeight)
    Private graph As Graphics = Graphics.FromImage(bit)
    Protected Bass As New Bass
    Private BB As Bass.BassBool
    Private Y As Integer = 0
    ''' <summary>
    ''' Peak positions kept between frames, so the meter markers can fall back gradually.
    ''' </summary>
    Private PeakLeft As Integer = 0
    Private PeakRight As Integer = 0

    Private _Description As String = "Scope, Level, and Circle"
    Public Overrides ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property

#Region "Drawing Functions"

    Private Sub DrawHorizontalLevels()
        Dim level As Integer
        Dim levels() As Single

        Dim GreenPen As New Pen(Color.Azure, 2)
        Dim PeakPen As New Pen(Color.BlueViolet, 2)
        levels = New Single(GraphWidth * 3) {}
        level = 0
        Dim Left As Integer = 0
        Dim Right As Integer = 0
        Dim curPey As Integer = 10
        ' Meters sit 140 px from the right edge: a 130 px white frame plus a margin. The left
        ' meter is near the top and the right meter near the bottom.
        Dim curPex As Integer = GraphWidth - 140
        Dim curPeyb As Integer = GraphHeight - 20
        Dim curPexb As Integer = GraphWidth - 140

        level = Math.Max(Bass.BASS_ChannelGetLevel(StreamID), 0)
        ' Low word is the left level and high word the right, each 0 to 32768. Dividing by 256
        ' gives 0 to 128 pixels. Option Strict requires the CInt. A channel that is not playing
        ' returns -1, taken as silence.
        Left = CInt(Bass.GetLoWord(level) / 256)
        Right = CInt(Bass.GetHiWord(level) / 256)

        'Lets find the greater setting and store it for peak tracking
        If Left > Right Then
            level = Left
        Else
            level = Right
        End If

        'Track the peak left
        If PeakLeft < Left Then
            PeakLeft = Left
        Else
            PeakLeft -= 1
        End If

        'Track the peak right
        If PeakRight < Right Then
            PeakRight = Right
        Else
            PeakRight -= 1
        End If


        Dim r As Rectangle = New Rectangle(curPex + 1, curPey + 1, 128, 8)

        ' The gradient spans the left meter's x range. The right meter uses the same x range, so
        ' the same brush colours it identically.
        Dim brush As LinearGradientBrush = New LinearGradientBrush(r, Color.Lime, Color.Red, LinearGradientMode.Horizontal)

        ' Frame first, then the full gradient. The black fill then covers everything past Left, so
        ' the visible bar is Left px long. Example: Left 64 blacks out 64 px from offset 65.
        graph.FillRectangle(Brushes.White, curPex, curPey, 130, 10)
        graph.FillRectangle(brush, curPex + 1, curPey + 1, 128, 8)
        graph.FillRectangle(Brushes.Black, curPex + 1 + Left, curPey + 1, 128 - Left, 8)

        graph.FillRectangle(Brushes.Pink, curPex + 1 + PeakLeft, curPey + 1, 2, 8)

        graph.FillRectangle(Brushes.White, curPexb, curPeyb, 130, 10)
        graph.FillRectangle(brush, curPexb + 1, curPeyb + 1, 128, 8)
        graph.FillRectangle(Brushes.Black, curPexb + 1 + Right, curPeyb + 1, 128 - Right, 8)

        graph.FillRectangle(Brushes.Pink, curPexb + 1 + PeakRight, curPeyb + 1, 2, 8)

        Try
            brush.Dispose()
            GreenPen.Dispose()
            PeakPen.Dispose()
        Catch ex As Exception

        Finally
            brush = Nothing
            GreenPen = Nothing
            PeakPen = Nothing
        End Try


    End Sub

    Private Sub DrawLevelCircle()
        Dim levels() As Single

        Dim LevelPen As New Pen(Color.Green, 2)

        levels = New Single(1023) {}
        Dim level As Integer = 0
        ' A new generator is seeded from the current millisecond on each call, so the circle
        ' colour changes from frame to frame.
        Dim R As New Random(System.DateTime.Now.Millisecond)

        ' Gives -1 to 255, used both as alpha and as diameter. Silence gives -1, hence the clamp.
        ' The -1 of a channel that is not playing is taken as silence.
        level = CInt(Bass.GetLoWord(Math.Max(Bass.BASS_ChannelGetLevel(StreamID), 0)) / 128) - 1

        If level < 0 Then
            level = 0
        End If

        ' Alpha equals the level, so quiet audio draws a faint circle. Random.Next excludes its
        ' upper bound, so each colour component is 50 to 254.
        LevelPen.Color = Color.FromArgb(level, R.Next(50, 255), R.Next(50, 255), R.Next(50, 255))
        ' Example: level 140 gives a 10 px pen and a 140 px circle centred in the bitmap.
        LevelPen.Width = CInt(level / 14)
        graph.DrawEllipse(LevelPen, CInt(GraphWidth / 2 - level / 2), CInt(GraphHeight / 2 - level / 2), level, level)

        Try
            levels = Nothing
            LevelPen.Dispose()
        Catch ex As Exception

        Finally
            LevelPen = Nothing

        End Try

    End Sub

    Private Sub DrawSideBySideScopes()
        Dim y1, y2, c, ch As Integer
        Dim WhitePen As New Pen(Color.White, 2)
        Dim PinkPen As New Pen(Color.Pink, 2)
        ' Asking for GraphWidth*2 bytes yields GraphWidth 16-bit samples, which fits this buffer.
        Dim buffer() As Short = New Short(GraphWidth * 2) {}
        Dim WhiteSide As Boolean = False
        ' ch is the byte count returned, ch / 2 samples.
        ch = Bass.BASS_ChannelGetData(StreamID, buffer(0), GraphWidth * 2)

        ' Consecutive samples alternate between the white and pink traces.
        For c = 0 To ch \ 2 - 1
            WhiteSide = Not WhiteSide
            If WhiteSide = True Then
                ' Maps a sample from -32768..32767 to 0..GraphHeight/2. With ch = GraphWidth*2, x
                ' works out to c, one pixel per sample.
                y1 = CInt((((buffer(c) + 32768) / 65535) * (GraphHeight / 2)))
                y2 = CInt(((GraphWidth * c * 2) / ch))
                ' Baseline of GraphHeight/8 - 12. Example: height 320 gives 28, and the pink
                ' baseline below gives 160 - 40 + 24 = 144.
                Y = CInt((GraphHeight / 4) / 2) - 12
                graph.DrawLine(WhitePen, y2, Y + y1, y2 + 2, Y + y1 + 2)
            Else
                y1 = CInt((((buffer(c) + 32768) / 65535) * (GraphHeight / 2)))
                y2 = CInt(((GraphWidth * c * 2) / ch))
                Y = CInt((GraphHeight / 4 * 2) - (GraphHeight / 4 / 2)) + 24
                graph.DrawLine(PinkPen, y2, Y + y1, y2 + 2, Y + y1 + 2)
            End If
        Next

        Try
            WhitePen.Dispose()
            PinkPen.Dispose()
        Catch ex As Exception

        Finally
            WhitePen = Nothing
            PinkPen = Nothing
        End Try

    End Sub

#Region "Spectrum"

    Private Sub DrawSideBySideFFT()
        Dim item As Integer
        Dim WhitePen As New Pen(Color.White, 2)
        Dim PinkPen As New Pen(Color.Pink, 2)


        Dim FFT(GraphWidth * 3) As Single

        ' Returns without drawing when the stream is not playing. The pens are disposed here
        ' because this exit skips the cleanup at the end.
        If Bass.BASS_ChannelIsActive(StreamID) <> Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING Then
            WhitePen.Dispose()
            PinkPen.Dispose()
            Exit Sub
        End If

        Bass.BASS_ChannelGetData(StreamID, FFT(0), &H80000001)
        ' One bar every 4 px reading FFT(item+1). Example: width 400 gives 101 bars reading FFT(1)
        ' to FFT(401).
        For item = 0 To GraphWidth Step 4
            ' The square root lifts small values. Example: 0.01 becomes 0.1 × 3 × 300 = 90 px at
            ' height 300. The result is clamped to 0..GraphHeight.
            Dim LineHeight As Integer = CInt(Sqrt(FFT(item + 1)) * 3 * GraphHeight)
            If LineHeight > GraphHeight Then LineHeight = GraphHeight
            If LineHeight < 0 Then LineHeight = 0
            ' The white bar rises from the vertical centre and the pink bar mirrors it downward
            ' with the same length.
            graph.DrawLine(WhitePen, item + 2, GraphHeight \ 2, item + 2, GraphHeight \ 2 - LineHeight)
            graph.DrawLine(PinkPen, item + 2, GraphHeight \ 2 + LineHeight, item + 2, GraphHeight \ 2)
        Next

        Try
            WhitePen.Dispose()
            PinkPen.Dispose()
        Catch ex As Exception

        Finally
            WhitePen = Nothing
            PinkPen = Nothing
        End Try
    End Sub

#End Region

    Private Sub RenderOutput()
        Try
            If VideoPreview IsNot Nothing Then
                ' Each target gets its own copy of the bitmap, which is redrawn in place on the
                ' next frame. Control errors are ignored.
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
        Return num ^ 0.5
    End Function

#End Region

    Public Overrides Sub Render()
        ' Skips the frame when neither target exists.
        If VideoPreview Is Nothing And VideoOutput Is Nothing Then Exit Sub

        graph.SmoothingMode = SmoothingMode.HighSpeed
        ' Make sure all of our Effects have a black background
        graph.Clear(Color.Black)

        ' The spectrum is drawn first so the circle lands on top of it.
        DrawSideBySideFFT()
        DrawLevelCircle()
        RenderOutput()

    End Sub

    Public Overrides Sub Start()
        If _thSubThread IsNot Nothing Then Exit Sub

        ' AddressOf MyBase.Start binds to the base implementation, not this override, so the
        ' thread does not recurse into this method.
        _thSubThread = New Thread(AddressOf MyBase.Start)
        _thSubThread.Name = "Visualization Thread"
        _thSubThread.IsBackground = True
        _thSubThread.Start()

    End Sub

    Public Overrides Sub [Stop]()

        If _thSubThread Is Nothing Then Exit Sub
        ' After the base Stop, waits for the loop thread to end. Clearing the field then lets
        ' Start run again.
        MyBase.Stop()
        ' Waits in 10 ms slices, writing a debug line on each wait until the thread ends.
        While Not _thSubThread.Join(10)
            Debug.WriteLine("DetectCuePoints() Stop: " & Environment.TickCount)
        End While
        _thSubThread = Nothing
    End Sub

    ''' <summary>
    ''' Valid only between Start and the end of Stop, because the thread reference is Nothing
    ''' otherwise.
    ''' </summary>
    Public Function GetInternalThreadState() As System.Threading.ThreadState
        Return _thSubThread.ThreadState
    End Function
End Class
