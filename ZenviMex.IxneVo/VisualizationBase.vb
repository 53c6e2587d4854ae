' Runs a polling render loop: Start sleeps Interval milliseconds per pass and calls the
' overridable Render while a stream is set, blocking its calling thread until Stop sets the cancel
' flag. ShowFrame passes each drawn bitmap to a picture box as a copy, on that box's own thread.
Imports System.Threading

Partial Public Class VisualizationBase
    Private _CancelFlag As Boolean = False
    Private StartTime As Integer = 0
    Private sTime As Integer = 0
    Private StartTimeDate As DateTime
    Private PlaybackCount As Integer = 0
    Private FPS As Integer = 24

#Region " Properties "
    Private _Description As String = "Base Class for Visualizations"
    Public Overridable ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds slept before each loop pass; the default 75 gives at most about 13 passes a
    ''' second.
    ''' </summary>
    Private _Interval As Integer = 75
    Public Property Interval() As Integer
        Get
            Return _Interval
        End Get
        Set(ByVal value As Integer)
            _Interval = value
        End Set
    End Property

    Private _StreamID As Integer = 0
    Public Property StreamID() As Integer
        Get
            Return _StreamID
        End Get
        Set(ByVal value As Integer)
            _StreamID = value
        End Set
    End Property

    Private _VideoPreview As Control
    Public Property VideoPreview() As Control
        Get
            Return _VideoPreview
        End Get
        Set(ByVal value As Control)
            _VideoPreview = value
        End Set
    End Property

    Private _VideoOutput As Control
    Public Property VideoOutput() As Control
        Get
            Return _VideoOutput
        End Get
        Set(ByVal value As Control)
            _VideoOutput = value
        End Set
    End Property

    Private _VisualHeight As Integer = 270
    Public Property VisualHeight() As Integer
        Get
            Return _VisualHeight
        End Get
        Set(ByVal value As Integer)
            _VisualHeight = value
        End Set
    End Property

    Private _VisualWidth As Integer = 350
    Public Property VisualWidth() As Integer
        Get
            Return _VisualWidth
        End Get
        Set(ByVal value As Integer)
            _VisualWidth = value
        End Set
    End Property
#End Region

    Public Overridable Sub Start()
        _CancelFlag = False
        While Not _CancelFlag
            Thread.Sleep(_Interval)
            ' PlaybackCount resets whenever Now differs from the stored time and climbs only when
            ' passes read an identical Now, so Render is skipped after 25 passes (counts 0 to 24
            ' against FPS) at one timestamp.
            If Now <> StartTimeDate Then
                PlaybackCount = 0
                StartTimeDate = Now
            Else
                PlaybackCount = PlaybackCount + 1
            End If
            ' A StreamID of 0 means no stream is set; the loop keeps sleeping without rendering.
            If _StreamID <> 0 Then
                If PlaybackCount <= FPS Then
                    Try
                        Render()
                    Catch ex As Exception
                        Debug.WriteLine(ex.ToString)
                    End Try
                    If _CancelFlag Then Exit While
                End If
            End If
            If _CancelFlag Then Exit While
        End While
    End Sub

    ''' <summary>
    ''' Returns at once; the loop exits after its current sleep or Render, so a caller that must
    ''' wait has to join the thread itself.
    ''' </summary>
    Public Overridable Sub [Stop]()
        _CancelFlag = True
    End Sub

    ''' <summary>
    ''' Hands the control a copy of the frame on the control's own thread, so the next frame is drawn
    ''' into bit while the control paints the copy. The copy it showed before is disposed.
    ''' </summary>
    Friend Shared Sub ShowFrame(ByVal pb As PictureBox, ByVal bit As Bitmap)
        Dim frame As Image = CType(bit.Clone(), Image)
        ' Tagging the copy with its source bitmap lets the next call dispose only images made from
        ' this bitmap, leaving any image set by other code alone.
        frame.Tag = bit
        Dim show As MethodInvoker = Sub()
                                        Dim old As Image = pb.Image
                                        pb.Image = frame
                                        If old IsNot Nothing AndAlso old.Tag Is bit Then old.Dispose()
                                    End Sub
        If pb.InvokeRequired Then pb.BeginInvoke(show) Else show()
    End Sub

End Class
