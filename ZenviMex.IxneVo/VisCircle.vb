Imports System.Threading
Imports System.Diagnostics
Imports System.Drawing.Imaging
Imports Un4seen.BassLib21
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

''' <summary>
''' Draws a level-sized circle, two waveform traces and two level meters into one reused bitmap on
''' each Render.
''' </summary>
Public Class VisCircle
    Inherits VisualizationBase

    Private _thSubThread As Thread
    Private GraphWidth As Integer = VisualWidth
    Private GraphHeight As Integer = VisualHeight
    ''' <summary>
    ''' Sized from VisualWidth and VisualHeight once, when the object is created.
    ''' </summary>
    Private bit As New Bitmap(GraphWidth, GraphHeight)
    Private graph As Graphics = Graphics.FromImage(bit)
    Protected Bass As New Bass
    Private BB As Bass.BassBool
    Private Y As Integer = 0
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
        Dim curPex As Integer = GraphWidth - 140
        Dim curPeyb As Integer = GraphHeight - 20
        Dim curPexb As Integer = GraphWidth - 140

        level = Math.Max(Bass.BASS_ChannelGetLevel(StreamID), 0)
        ' BASS packs the left level in the low word and the right in the high word, each 0 to
        ' 32768. Dividing by 256 gives 0 to 128, the pixel length of a meter bar. A channel that
        ' is not playing returns -1, taken as silence.
        Left = Bass.GetLoWord(level) / 256
        Right = Bass.GetHiWord(level) / 256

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


        ' The gradient covers the full 128 pixel bar inside a 130x10 white frame. Black then hides
        ' the part above the level, e.g. Left 32 leaves 32 pixels of colour and 96 of black.
        Dim r As Rectangle = New Rectangle(curPex + 1, curPey + 1, 128, 8)

        Dim brush As LinearGradientBrush = New LinearGradientBrush(r, Color.Lime, Color.Red, LinearGradientMode.Horizontal)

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
        Dim R As New Random(System.DateTime.Now.Millisecond)

        ' 32768 / 128 - 1 gives -1 to 255. Silence gives -1, so it is clamped to 0 below. The
        ' value is both the alpha and the diameter. The -1 of a channel that is not playing is
        ' taken as silence.
        level = CInt(Bass.GetLoWord(Math.Max(Bass.BASS_ChannelGetLevel(StreamID), 0)) / 128) - 1

        If level < 0 Then
            level = 0
        End If

        LevelPen.Color = Color.FromArgb(level, R.Next(50, 255), R.Next(50, 255), R.Next(50, 255))
        ' For example, level 255 gives an 18 pixel pen.
        LevelPen.Width = CInt(level / 14)
        ' The top-left corner is the centre less half the diameter, so the circle grows around the
        ' middle.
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
        Dim buffer() As Short = New Short(GraphWidth * 2) {}
        Dim WhiteSide As Boolean = False
        ' Samples alternate between the white and pink traces through WhiteSide. ch is the byte
        ' count returned, ch / 2 samples.
        ch = Bass.BASS_ChannelGetData(StreamID, buffer(0), GraphWidth * 2)

        For c = 0 To ch \ 2 - 1
            WhiteSide = Not WhiteSide
            If WhiteSide = True Then
                ' Maps a signed 16-bit sample onto 0 to half the height. Zero lands near a quarter
                ' of the height.
                y1 = ((buffer(c) + 32768) / 65535) * (GraphHeight / 2)
                y2 = (GraphWidth * c * 2) / ch
                ' White trace band near the top. The pink band below starts lower by half the
                ' height plus 36 pixels.
                Y = CInt((GraphHeight / 4) / 2) - 12
                graph.DrawLine(WhitePen, y2, Y + y1, y2 + 2, Y + y1 + 2)
            Else
                y1 = ((buffer(c) + 32768) / 65535) * (GraphHeight / 2)
                y2 = (GraphWidth * c * 2) / ch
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

        ' The spectrum is drawn only while the channel is playing.
        If Bass.BASS_ChannelIsActive(StreamID) <> Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING Then
            WhitePen.Dispose()
            PinkPen.Dispose()
            Exit Sub
        End If

        Bass.BASS_ChannelGetData(StreamID, FFT(0), &H80000001)
        For item = 0 To GraphWidth Step 4
            ' The square root lifts quiet bins. For example, a magnitude of 0.01 gives 0.1 * 3 =
            ' 0.3 of the height, and the result is clamped to the full height.
            Dim LineHeight As Integer = Sqrt(FFT(item + 1)) * 3 * GraphHeight
            If LineHeight > GraphHeight Then LineHeight = GraphHeight
            If LineHeight < 0 Then LineHeight = 0
            ' White bar up from the middle, pink bar mirrored downward.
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
                ' Each control gets its own copy of the bitmap, which the next frame draws into
                ' again. Errors are ignored so one failing control does not stop the other.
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
        If VideoPreview Is Nothing And VideoOutput Is Nothing Then Exit Sub

        graph.SmoothingMode = SmoothingMode.HighSpeed
        ' Make sure all of our Effects have a black background
        graph.Clear(Color.Black)

        ' Later calls paint over earlier ones, so the circle ends up underneath.
        DrawLevelCircle()
        DrawSideBySideScopes()
        DrawHorizontalLevels()
        RenderOutput()

    End Sub

    Public Overrides Sub Start()
        ' Only one thread per instance. A second Start is ignored until Stop clears the field.
        If _thSubThread IsNot Nothing Then Exit Sub

        _thSubThread = New Thread(AddressOf MyBase.Start)
        _thSubThread.Name = "Visualization Thread"
        _thSubThread.IsBackground = True
        _thSubThread.Start()

    End Sub

    Public Overrides Sub [Stop]()

        If _thSubThread Is Nothing Then Exit Sub
        ' Waits for the loop thread to end, then drops the reference so Start can create a new
        ' thread.
        MyBase.Stop()
        While Not _thSubThread.Join(10)
            Debug.WriteLine("DetectCuePoints() Stop: " & Environment.TickCount)
        End While
        _thSubThread = Nothing
    End Sub

    Public Function GetInternalThreadState() As System.Threading.ThreadState
        ' _thSubThread is Nothing before Start and after Stop, so this needs a running thread.
        Return _thSubThread.ThreadState
    End Function
End Class
