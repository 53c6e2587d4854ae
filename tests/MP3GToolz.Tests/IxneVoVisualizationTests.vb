Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports ZenviMex.IxneVo

Public Class IxneVoVisualizationTests

    Private Shared Function Colours(ByVal img As Image) As Integer
        Dim bmp As New Bitmap(img)
        Dim seen As New HashSet(Of Integer)
        For x As Integer = 0 To bmp.Width - 1 Step 3
            For y As Integer = 0 To bmp.Height - 1 Step 3
                seen.Add(bmp.GetPixel(x, y).ToArgb())
            Next
        Next
        Return seen.Count
    End Function

    ''' <summary>Plays a tone on the BASS stand-in and hands its stream to the test.</summary>
    Private Shared Sub OnPlayingTone(ByVal test As Action(Of Integer))
        Using t As New IxneVoTempDir
            FilePlayerFactory.InitBass()
            Dim p As iFilePlayer = FilePlayerFactory.OpenFile(t.Audio("vis.wav", 10, 0, 10))
            p.Load()
            p.Play()
            Try
                test(p.StreamID)
            Finally
                p.Stop()
                p.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FactoryHandsOutTheThreeInTurn()
        Dim order As Type() = {GetType(VisCircle), GetType(VisSpectScope), GetType(VisSpectCircle)}
        Dim first As Integer = Array.IndexOf(order, VisualizationFactory.GetRandomVisualization().GetType())
        For i As Integer = 1 To 3
            Assert.IsType(order((first + i) Mod 3), VisualizationFactory.GetRandomVisualization())
        Next
    End Sub

    <Fact>
    Public Sub EachVisualizationDrawsTheStreamAndStops()
        OnPlayingTone(Sub(stream)
                          For Each v As VisualizationBase In {New VisCircle, New VisSpectScope, New VisSpectCircle}
                              Dim pb As New PictureBox
                              v.StreamID = stream
                              v.VideoOutput = pb
                              v.Start()
                              Thread.Sleep(500)
                              v.Stop()
                              Thread.Sleep(200)
                              Assert.True(Colours(pb.Image) > 1, v.GetType().Name)
                              pb.Image = Nothing
                              Thread.Sleep(300)
                              Assert.Null(pb.Image) ' no frames after Stop
                          Next
                      End Sub)
    End Sub

    <Fact>
    Public Sub VisualizationsHandsFramesToItsOutputUntilStopped()
        OnPlayingTone(Sub(stream)
                          Dim v As New Visualizations
                          Dim pb As New PictureBox
                          v.StreamID = stream
                          v.VideoOutput = pb
                          Dim th As New Thread(AddressOf v.Start)
                          th.Start()
                          Thread.Sleep(500)
                          v.Stop()
                          Assert.True(th.Join(1000))
                          Assert.Equal(1, Colours(pb.Image)) ' only the black background
                      End Sub)
    End Sub

End Class
