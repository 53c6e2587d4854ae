' Runs a frame loop that paints audio-reactive graphics for one BASS channel and hands each frame
' to up to two controls. Start loops until Stop sets _CancelFlag; on each pass it sleeps Interval
' milliseconds and, while StreamID is non-zero, clears the shared bitmap and runs the group of
' drawing routines picked by VisNumber. It then passes the bitmap to VisualizationBase.ShowFrame.
' Each routine reads FFT bins, raw samples or peak levels of the channel in StreamID and paints
' through the single graph field, sharing the scratch field Y. Assigning a different StreamID
' rotates VisNumber, so the next stream gets the next group.
Imports Microsoft.VisualBasic
Imports System, System.Data

Imports System.Drawing.Drawing2D

''' <summary>
''' Draws visualizations of the BASS channel in StreamID into a single 350x270 bitmap, a copy of
''' which Start hands to the preview and output controls each frame.
''' </summary>
Public Class Visualizations
    ''' <summary>
    ''' Set to True only by Stop and cleared at the top of Start, which polls it at the start of
    ''' each pass, after drawing and at the end of the pass, so a Stop takes effect within about one
    ''' Interval plus one frame.
    ''' </summary>
    Dim _CancelFlag As Boolean = False
    Protected Bass As New Un4seen.BassLib21.Bass()

    'Enumerations (user input)
    Public Enum defScopeMode
        ScopeSideBySide
        ScopeDouble
        ScopeLeftOnly
        ScopeRightOnly
    End Enum

    'ByVals (We don't need these again)
    Dim BB As Un4seen.BassLib21.Bass.BassBool
    ''' <summary>
    ''' Scratch value shared by the drawing routines; each routine that uses it assigns it before
    ''' reading it, so nothing carries over between routines or frames.
    ''' </summary>
    Private Y As Integer = 0
    Private RetVal As Long = 0
    ''' <summary>
    ''' Starts at 1, so the first change of StreamID away from 0 selects group 2 in Start; later
    ''' changes cycle 0, 1, 2, 0.
    ''' </summary>
    Dim VisNumber As Integer = 1
    Dim HasCDG As Boolean = False
    Dim HasPlayed As Boolean = False
    Private Declare Function GetTickCount Lib "kernel32" () As Integer
    Dim GraphWidth As Integer = 350
    Dim GraphHeight As Integer = 270
    ''' <summary>
    ''' The same bitmap object is drawn on in place every frame; the controls get copies of it.
    ''' </summary>
    Dim bit As New Bitmap(GraphWidth, GraphHeight)
    Dim graph As Graphics = Graphics.FromImage(bit)
    Dim PeakLeft As Integer = 0
    Dim PeakRight As Integer = 0
    Dim StartTime As Integer = 0
    Dim sTime As Integer = 0

    Dim StartTimeDate As Date
    ''' <summary>
    ''' Reset to 0 whenever Now differs from StartTimeDate and incremented when it matches; Start
    ''' draws a frame only while the count is at most FPS.
    ''' </summary>
    Dim PlaybackCount As Integer = 0
    Dim FPS As Integer = 24

    'Constants
    Public Const sSize As Integer = 4 'FFT size
    Public Const VisGain As Integer = 5 'Amplify FFT value

    'Party light operation variables
    Dim angle As Integer = 0
    ''' <summary>
    ''' Milliseconds Start sleeps before each pass, read on every pass, so a change applies from the
    ''' next frame.
    ''' </summary>
    Dim _Interval As Integer = 75
    Public Property Interval() As Integer
        Get
            Return _Interval
        End Get
        Set(ByVal Value As Integer)
            _Interval = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 means no stream: Start keeps looping but draws and shows nothing while it stays 0.
    ''' </summary>
    Dim _StreamID As Integer = 0
    Public Property StreamID() As Integer
        Get
            Return _StreamID
        End Get
        Set(ByVal Value As Integer)
            ' A new stream moves on to the next of the visualizations 0 to 2.
            If _StreamID <> Value Then
                VisNumber += 1
                If VisNumber = 3 Then VisNumber = 0
            End If
            _StreamID = Value
        End Set
    End Property
    ''' <summary>
    ''' Start casts this to PictureBox; another control type raises an exception that Start
    ''' swallows, so that control shows nothing.
    ''' </summary>
    Private _VideoPreview As Control
    Public Property VideoPreview() As Control
        Get
            Return _VideoPreview
        End Get
        Set(ByVal Value As Control)
            _VideoPreview = Value
        End Set
    End Property
    Private _VideoOutput As Control
    Public Property VideoOutput() As Control
        Get
            Return _VideoOutput
        End Get
        Set(ByVal Value As Control)
            _VideoOutput = Value
        End Set
    End Property
    Private Function Sqrt(ByVal num As Double) As Double
        Return Math.Pow(num, 0.5)
    End Function

    ''' <summary>
    ''' Draws each FFT bin as a bar rising from row 135 and a mirrored bar falling from it, one
    ''' column every 4 pixels.
    ''' </summary>
    Private Sub Visual1()
        Dim p As New Pen(Color.Azure, 2)
        Dim p2 As New Pen(Color.BlueViolet, 2)
        Dim fft(1023) As Single

        ' If the channel is not playing, the pens are released and the frame stays as the black
        ' that Start cleared it to.
        If Bass.BASS_ChannelIsActive(_StreamID) <> Un4seen.BassLib21.Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING Then p.Dispose() : p2.Dispose() : Exit Sub
        Bass.BASS_ChannelGetData(_StreamID, fft(0), &H80000001)
        For x As Integer = 0 To GraphWidth Step sSize
            ' Worked example: a bin of 0.01 gives 0.1 * 3 * 270 = 81 px; any bin from about 0.111
            ' up hits the 270 clamp.
            Y = Sqrt(fft(x + 1)) * 3 * GraphHeight
            If Y > GraphHeight Then Y = GraphHeight
            If Y < 0 Then Y = 0
            graph.DrawLine(p, x + 2, GraphHeight \ 2, x + 2, GraphHeight \ 2 - Y)
            graph.DrawLine(p2, x + 2, GraphHeight \ 2 + Y, x + 2, GraphHeight \ 2)
        Next
        Try
            fft = Nothing

            p.Dispose()
            p2.Dispose()

        Catch ex As Exception

        Finally
            p = Nothing
            p2 = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Draws bars up from the bottom edge every 8 px, each topped by a 2 px yellow tick.
    ''' </summary>
    Private Sub DrawRedFFT()
        Dim p As New Pen(Color.Red, 5)
        Dim p2 As New Pen(Color.Yellow, 5)
        Dim fft(1023) As Single

        If Bass.BASS_ChannelIsActive(_StreamID) <> Un4seen.BassLib21.Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING Then p.Dispose() : p2.Dispose() : Exit Sub
        Bass.BASS_ChannelGetData(_StreamID, fft(0), &H80000001)
        For x As Integer = 0 To GraphWidth Step sSize * 2
            Y = Sqrt(fft(x + 1)) * 3 * GraphHeight
            If Y > GraphHeight Then Y = GraphHeight
            graph.DrawLine(p, x + 2, GraphHeight, x + 2, GraphHeight - Y)
            graph.DrawLine(p2, x + 2, GraphHeight - Y, x + 2, GraphHeight - Y - 2)
        Next
        Try
            fft = Nothing

            p.Dispose()
            p2.Dispose()
        Catch ex As Exception

        Finally
            p = Nothing
            p2 = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Draws two passes of randomly coloured ellipses along the FFT: left to right with zero
    ''' height, then right to left with a height taken from the left-channel level.
    ''' </summary>
    Private Sub DrawGreenCircles()
        Dim p As New Pen(Color.Green, 2)
        Dim fft(1023) As Single
        Dim rnd As Random
        Dim yy As Integer

        Dim x As Integer = 0
        yy = 0
        If Bass.BASS_ChannelIsActive(_StreamID) <> Un4seen.BassLib21.Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING Then p.Dispose() : Exit Sub
        Bass.BASS_ChannelGetData(_StreamID, fft(0), &H80000001)
        rnd = New Random(Now.Millisecond)
        For x = 0 To GraphWidth Step sSize
            Y = Sqrt(fft(x + 1)) * 3 * GraphHeight - sSize
            If Y > GraphHeight Then Y = GraphHeight
            ' Random.Next excludes its upper bound, so alpha runs from 15 to 254 and each colour
            ' channel from 50 to 254.
            p.Color = Color.FromArgb(rnd.Next(15, 255), rnd.Next(50, 255), rnd.Next(50, 255), rnd.Next(50, 255))
            p.Width = rnd.Next(1, 3)
            graph.DrawEllipse(p, x, GraphHeight - Y, 5, yy)
        Next
        rnd = New Random(Now.Millisecond)
        For x = GraphWidth To 0 Step -sSize
            Y = Sqrt(fft(x + 1)) * 3 * GraphHeight - sSize
            yy += 1
            ' Lifts the ellipse by the height from the previous column plus one, so louder audio
            ' raises the circles as well as stretching them.
            Y += yy
            If Y > GraphHeight Then Y = GraphHeight
            p.Color = Color.FromArgb(rnd.Next(15, 255), rnd.Next(50, 255), rnd.Next(50, 255), rnd.Next(50, 255))
            p.Width = rnd.Next(1, 7)
            ' Worked example: a left level of 16384 gives 16384 / 256 = 64, then / 5 = 12.8,
            ' stored as 13.
            yy = Bass.GetLoWord(Bass.BASS_ChannelGetLevel(_StreamID)) / 256 / VisGain
            graph.DrawEllipse(p, x, GraphHeight - Y, VisGain, yy)
        Next
        Try
            fft = Nothing

            p.Dispose()
        Catch ex As Exception

        Finally
            p = Nothing
        End Try
    End Sub
    Private Sub DrawSideBySideFFT()
        Dim p As New Pen(Color.White, 2)
        Dim p2 As New Pen(Color.Pink, 2)
        ' 1051 entries, so reads up to index 351 stay inside the array; entries the call does not
        ' fill stay 0 and draw zero-length bars.
        Dim fft(GraphWidth * 3) As Single
        Dim barHeight As Integer

        If Bass.BASS_ChannelIsActive(_StreamID) <> Un4seen.BassLib21.Bass.BASS_ACTIVE.BASS_ACTIVE_PLAYING Then p.Dispose() : p2.Dispose() : Exit Sub
        Bass.BASS_ChannelGetData(_StreamID, fft(0), &H80000001)
        For x As Integer = 0 To GraphWidth Step sSize
            barHeight = Sqrt(fft(x + 1)) * 3 * GraphHeight
            If barHeight > GraphHeight Then barHeight = GraphHeight
            If barHeight < 0 Then barHeight = 0
            graph.DrawLine(p, x + 2, GraphHeight \ 2, x + 2, GraphHeight \ 2 - barHeight)
            graph.DrawLine(p2, x + 2, GraphHeight \ 2 + barHeight, x + 2, GraphHeight \ 2)
        Next
        Try
            p.Dispose()
            p2.Dispose()
        Catch ex As Exception

        Finally
            p = Nothing
            p2 = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Draws the left and right samples as two dotted traces, the left across the upper part of the
    ''' bitmap and the right across the lower part.
    ''' </summary>
    Private Sub DrawSideBySideScopes()
        Dim i, y1, x As Integer
        Dim left As Boolean
        Dim l As Integer
        Dim p As New Pen(Color.White, 2)
        Dim p2 As New Pen(Color.Pink, 2)
        Dim buffer(GraphWidth * 2) As Short

        left = False
        ' The length is in bytes: 700 bytes of 16-bit interleaved stereo. l receives the byte
        ' count actually returned, which holds l / 2 samples.
        l = Bass.BASS_ChannelGetData(_StreamID, buffer(0), GraphWidth * 2)
        ' left flips before each test, so even indices are left samples and odd ones are right. A
        ' failed call returning -1 gives l \ 2 - 1 = -1, and the loop does not run.
        For i = 0 To l \ 2 - 1
            left = Not left
            If left Then
                ' Adding the Integer 32768 widens the Short first, which maps -32768..32767 onto
                ' 0..135; a sample of 0 lands at about 67.5, rounded to 68.
                y1 = CInt((buffer(i) + 32768) / 65535 * (GraphHeight / 2))
                ' With the full 700 bytes, x = 350 * i * 2 / 700 = i, one pixel per sample, so
                ' left dots fall on even x and right dots on odd x.
                x = CInt(GraphWidth * i * 2 / l)
                ' CInt(33.75) - 12 = 22 is the top of the left trace's 135-pixel band; the right
                ' band below starts at CInt(101.25) + 24 = 125.
                Y = CInt(GraphHeight / 4 / 2) - 12
                graph.DrawLine(p, x, Y + y1, x + 2, Y + y1 + 2)
            Else
                y1 = CInt((buffer(i) + 32768) / 65535 * (GraphHeight / 2))
                x = CInt(GraphWidth * i * 2 / l)
                Y = CInt(GraphHeight / 4 * 2 - (GraphHeight / 4) / 2) + 24
                graph.DrawLine(p2, x, Y + y1, x + 2, Y + y1 + 2)
            End If
        Next
        Try
            p.Dispose()
            p2.Dispose()
        Catch ex As Exception

        Finally
            p = Nothing
            p2 = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Draws two 128-pixel meters at x = 210, the left one at row 10 and the right one at row 250.
    ''' A lime-to-red gradient is painted at full length, then black covers everything past the
    ''' current level, and a 2-pixel pink mark shows the held peak.
    ''' </summary>
    Private Sub DrawHorizontalLevels()
        Dim lPeakL As Integer
        Dim lPeakR As Integer
        Dim reg As Drawing2D.LinearGradientBrush
        Dim level As Integer = 0
        Dim fft(GraphWidth * 3) As Single
        Dim Left As Integer = 0
        Dim Right As Integer = 0
        Dim Top As Integer = 10
        Dim RightEdge As Integer = GraphWidth - 140
        Dim lb As Integer = GraphHeight - 20
        Dim rb As Integer = GraphWidth - 140
        Dim rect As Rectangle
        Dim p As New Pen(Color.Azure, 2)
        Dim p2 As New Pen(Color.BlueViolet, 2)

        ' A channel that is not playing returns -1, taken as silence.
        level = Math.Max(Bass.BASS_ChannelGetLevel(_StreamID), 0)
        ' Each 0..32768 half-word divided by 256 gives 0..128 px; 16384 lights 64 px, and 32768
        ' leaves a zero-width black cover.
        Left = Bass.GetLoWord(level) / 256
        Right = Bass.GetHiWord(level) / 256
        If Left > Right Then
            level = Left
        Else
            level = Right
        End If
        ' A peak jumps up to a higher level at once and otherwise falls by 1 px per call.
        If PeakLeft < Left Then PeakLeft = Left Else PeakLeft -= 1
        If PeakRight < Right Then PeakRight = Right Else PeakRight -= 1
        rect = New Rectangle(RightEdge + 1, Top + 1, 128, 8)
        reg = New LinearGradientBrush(rect, Color.Lime, Color.Red, LinearGradientMode.Horizontal)
        graph.FillRectangle(Brushes.White, RightEdge, Top, 130, 10)
        graph.FillRectangle(Brushes.Black, RightEdge + 1, Top + 1, 128, 8)
        graph.FillRectangle(reg, RightEdge + 1, Top + 1, 128, 8)
        graph.FillRectangle(Brushes.Black, RightEdge + 1 + Left, Top + 1, 128 - Left, 8)
        graph.FillRectangle(Brushes.Pink, RightEdge + 1 + PeakLeft, Top + 1, 2, 8)
        graph.FillRectangle(Brushes.White, rb, lb, 130, 10)
        graph.FillRectangle(reg, rb + 1, lb + 1, 128, 8)
        graph.FillRectangle(Brushes.Black, rb + 1 + Right, lb + 1, 128 - Right, 8)
        graph.FillRectangle(Brushes.Pink, rb + 1 + PeakRight, lb + 1, 2, 8)
        Try
            reg.Dispose()
            p.Dispose()
            p2.Dispose()
        Catch ex As Exception

        Finally
            reg = Nothing
            p = Nothing
            p2 = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Draws the left samples and then the right samples as two traces at random heights, each with
    ''' its own random colour and width.
    ''' </summary>
    Private Sub DrawRandomScopes()
        Dim y1 As Integer
        Dim i As Integer
        Dim x As Integer
        Dim p As New Pen(Color.White, 1)
        Dim p2 As New Pen(Color.Pink, 1)
        Dim buffer(GraphWidth * 2) As Short
        Dim rnd As Random
        Dim l As Integer

        rnd = New Random(Now.Millisecond)
        ' 1000 bytes fit in the 701-element Short buffer, which holds 1402 bytes. l bytes are
        ' l / 2 samples.
        l = 1000
        l = Bass.BASS_ChannelGetData(_StreamID, buffer(0), l)
        Y = rnd.Next(0, CInt(GraphHeight / 4 * 2))
        rnd = New Random(Now.Millisecond)
        p.Color = Color.FromArgb(rnd.Next(15, 255), rnd.Next(50, 255), rnd.Next(50, 255), rnd.Next(50, 255))
        p.Width = rnd.Next(1, 7)
        ' Even indices are left samples; with 1000 bytes, x = 0.7 * i, so i up to 498 spans about
        ' 349 px.
        For i = 0 To l \ 2 - 1 Step 2
            y1 = CInt((buffer(i) + 32768) / 65535 * (GraphHeight / 2))
            x = CInt(GraphWidth * i * 2 / l)
            graph.DrawLine(p, x, Y + y1, x + 1, Y + y1 + 1)
        Next
        ' CInt rounds halves to even, so the bounds are 68 and 202 and the offset falls between 68
        ' and 201.
        Y = rnd.Next(CInt(GraphHeight / 4), CInt((GraphHeight / 4) * 3))
        rnd = New Random(Now.Millisecond)
        p2.Color = Color.FromArgb(rnd.Next(15, 255), rnd.Next(50, 255), rnd.Next(50, 255), rnd.Next(50, 255))
        p2.Width = rnd.Next(1, 7)
        For i = 1 To l \ 2 - 1 Step 2
            y1 = CInt((buffer(i) + 32768) / 65535 * (GraphHeight / 2))
            x = CInt(GraphWidth * i / 500)
            graph.DrawLine(p2, x, Y + y1, x + 1, Y + y1 + 1)
        Next
        Try
            p.Dispose()
            p2.Dispose()
        Catch ex As Exception

        Finally
            p = Nothing
            p2 = Nothing
            rnd = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Draws one circle centred on the bitmap whose diameter, alpha and pen width all follow the
    ''' left-channel level.
    ''' </summary>
    Private Sub DrawLevelCircle()
        Dim p As New Pen(Color.Green, 2)
        Dim fft(1023) As Single
        Dim rnd As Random
        Dim yy As Integer

        Dim x As Integer = 0
        yy = 0
        rnd = New Random(Now.Millisecond)
        ' Scales the 0..32768 level to 0..255 so it can serve as alpha, which Color.FromArgb
        ' requires to stay within 0 to 255. The -1 of a channel that is not playing is silence.
        yy = Bass.GetLoWord(Math.Max(Bass.BASS_ChannelGetLevel(_StreamID), 0)) / 128 - 1
        If yy < 0 Then yy = 0
        p.Color = Color.FromArgb(yy, rnd.Next(50, 255), rnd.Next(50, 255), rnd.Next(50, 255))
        ' Worked example: a level of 16384 gives yy = 127, so alpha 127, diameter 127 and width
        ' CInt(9.07) = 9; a full-scale 32768 gives 255 and width 18.
        p.Width = CInt(yy / 14)
        graph.DrawEllipse(p, CInt(GraphWidth / 2 - yy / 2), CInt(GraphHeight / 2 - yy / 2), yy, yy)
        Try
            fft = Nothing

            p.Dispose()
        Catch ex As Exception

        Finally
            p = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Blocks the caller until _CancelFlag is set, so Stop has to be called from outside this loop.
    ''' </summary>
    Public Overridable Sub Start()
        _CancelFlag = False
        Do
            If _CancelFlag Then
                Exit Sub
            End If

            System.Threading.Thread.Sleep(_Interval)
            If Now <> StartTimeDate Then
                Me.PlaybackCount = 0
                StartTimeDate = Now
            Else
                PlaybackCount += 1
            End If
            If _StreamID <> 0 Then
                If PlaybackCount <= FPS Then
                    ' The bitmap is cleared on every pass because each routine only paints over
                    ' what is already there.
                    graph.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

                    graph.Clear(Color.Black)


                    ' An exception in a drawing routine goes to debug output, and the partly drawn
                    ' frame is still shown.
                    Try
                        If VisNumber = 0 Then
                            DrawSideBySideFFT()
                            DrawHorizontalLevels()
                        ElseIf VisNumber = 1 Then
                            DrawRedFFT()
                            DrawRandomScopes()
                            DrawSideBySideScopes()
                        ElseIf VisNumber = 2 Then
                            DrawHorizontalLevels()
                            DrawLevelCircle()
                            DrawSideBySideScopes()
                        ElseIf VisNumber = 3 Then
                        ElseIf VisNumber = 4 Then

                        End If
                    Catch ex As Exception
                        System.Diagnostics.Debug.WriteLine(ex.ToString)

                    End Try
                    ' Checked again so that a Stop arriving during drawing ends the loop before
                    ' the frame is sent.
                    If _CancelFlag Then
                        Exit Sub
                    End If
                    Try
                        ' Preview and output sit in separate Try blocks, so a failure on one still
                        ' lets the other receive the frame.
                        If _VideoPreview IsNot Nothing Then VisualizationBase.ShowFrame(CType(_VideoPreview, PictureBox), bit)
                    Catch ex As Exception

                    End Try
                    Try
                        If _VideoOutput IsNot Nothing Then VisualizationBase.ShowFrame(CType(_VideoOutput, PictureBox), bit)
                    Catch ex As Exception

                    End Try
                Else
                End If

            End If
            If _CancelFlag Then
                Exit Sub

            End If
        Loop
    End Sub
    ''' <summary>
    ''' Only raises the flag and returns at once; Start ends at its next check of the flag.
    ''' </summary>
    Public Overridable Sub [Stop]()
        _CancelFlag = True


        'our Start sub listens to this and closes
    End Sub

End Class
