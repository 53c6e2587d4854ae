Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports ZenviMex.IxneVo

Public Class IxneVoVisualizationTests

    ''' <summary>
    ''' Counts distinct ARGB values on every third column and row, which keeps the GetPixel calls
    ''' few; more than one value means something was drawn on the background.
    ''' </summary>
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

    ''' <summary>Whether the colour shows left of x 200, where no level meter is drawn.</summary>
    Private Shared Function Shows(ByVal img As Image, ByVal c As Color) As Boolean
        Dim bmp As New Bitmap(img)
        ' Scans the full height of columns 0 to 199 and stops at the first match.
        For x As Integer = 0 To 199
            For y As Integer = 0 To bmp.Height - 1
                If bmp.GetPixel(x, y).ToArgb() = c.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>Plays a tone on the BASS stand-in and hands its player to the test.</summary>
    Private Shared Sub OnPlayingTone(ByVal test As Action(Of iFilePlayer))
        Using t As New IxneVoTempDir
            FilePlayerFactory.InitBass()
            ' Load and Play come before each test reads StreamID from the playing player.
            Dim p As iFilePlayer = FilePlayerFactory.OpenFile(t.Audio("vis.wav", 10, 0, 10))
            p.Load()
            p.Play()
            ' Finally stops and closes the player even when an assertion throws, before the temp
            ' directory is disposed.
            Try
                test(p)
            Finally
                p.Stop()
                p.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FactoryHandsOutTheThreeInTurn()
        ' The expected rotation: from whatever the first call returns, the next three calls must
        ' cycle on, e.g. first = 2 gives indexes (2+1) Mod 3 = 0, then 1, then 2.
        Dim order As Type() = {GetType(VisCircle), GetType(VisSpectScope), GetType(VisSpectCircle)}
        Dim first As Integer = Array.IndexOf(order, VisualizationFactory.GetRandomVisualization().GetType())
        For i As Integer = 1 To 3
            Assert.IsType(order((first + i) Mod 3), VisualizationFactory.GetRandomVisualization())
        Next
    End Sub

    <Fact>
    Public Sub EachVisualizationDrawsTheStreamAndStops()
        OnPlayingTone(Sub(player)
                          ' Each visualization runs twice, the second time on a paused stream; in
                          ' that pass an image is required, but not more than one colour.
                          For Each paused As Boolean In {False, True}
                              If paused Then player.Pause() ' the level then reads -1
                              For Each v As VisualizationBase In {New VisCircle, New VisSpectScope, New VisSpectCircle}
                                  Dim pb As New PictureBox
                                  v.StreamID = player.StreamID
                                  v.VideoOutput = pb
                                  ' Start returns here, so the test sleeps 500 ms while frames are
                                  ' drawn and then stops it.
                                  v.Start()
                                  Thread.Sleep(500)
                                  v.Stop()
                                  ' Gives a frame that was in progress at Stop time the chance to
                                  ' land before the check.
                                  Thread.Sleep(200)
                                  Assert.True(pb.Image IsNot Nothing AndAlso (paused OrElse Colours(pb.Image) > 1), v.GetType().Name & If(paused, " paused", ""))
                                  ' Cleared so that a frame drawn after Stop would show up as a
                                  ' non-null image.
                                  pb.Image = Nothing
                                  Thread.Sleep(300)
                                  Assert.Null(pb.Image) ' no frames after Stop
                              Next
                          Next
                      End Sub)
    End Sub

    <Fact>
    Public Sub VisualizationsHandsFramesToItsOutputUntilStopped()
        OnPlayingTone(Sub(player)
                          Dim v As New Visualizations
                          Dim pb As New PictureBox
                          v.VideoOutput = pb
                          ' Each new stream moves on to the next visualization: after 0, 4 and 3 other
                          ' streams the tone gets visualizations 2, 1 and (paused) 2.
                          For Each others As Integer In {0, 4, 3}
                              ' Negative IDs serve as streams other than the tone; each assignment
                              ' advances the rotation once.
                              For i As Integer = 1 To others
                                  v.StreamID = -i
                              Next
                              ' Only the last round, after three other streams, plays the tone
                              ' paused.
                              If others = 3 Then player.Pause()
                              v.StreamID = player.StreamID
                              ' Start runs on its own thread so the test can stop it and require,
                              ' through Join, that it returns within 1 s.
                              Dim th As New Thread(AddressOf v.Start)
                              th.Start()
                              Thread.Sleep(500)
                              v.Stop()
                              Assert.True(th.Join(1000))
                              ' Pink must appear in the strip left of x 200 for each of the three
                              ' picks.
                              Assert.True(Shows(pb.Image, Color.Pink), "after " & others & " other streams") ' the lower scope trace
                          Next
                      End Sub)
    End Sub

    <Fact>
    Public Sub FramesReachTheControlOnItsThreadAsNewImages()
        OnPlayingTone(Sub(player)
                          ' A shown form gives the PictureBox a handle, and DoEvents pumps its
                          ' messages, so frames sent to the control's thread can arrive.
                          Using f As New Form
                              Dim pb As New PictureBox
                              f.Controls.Add(pb)
                              f.Show()
                              Dim ui As Thread = Thread.CurrentThread
                              Dim offThread As Boolean = False
                              ' Set if any Invalidated is raised off the test thread; once True it
                              ' stays True.
                              AddHandler pb.Invalidated, Sub() offThread = offThread OrElse Thread.CurrentThread IsNot ui
                              ' Declared as Object so the same late-bound calls serve the three
                              ' visualizations and Visualizations alike.
                              For Each v As Object In {New VisCircle, New VisSpectScope, New VisSpectCircle, New Visualizations}
                                  Application.DoEvents()
                                  pb.Image = Nothing
                                  v.StreamID = player.StreamID
                                  v.VideoOutput = pb
                                  ' A lambda is used because v is Object and AddressOf cannot bind
                                  ' late.
                                  Dim th As New Thread(Sub() v.Start())
                                  th.Start()
                                  Dim frames As New HashSet(Of Image)
                                  ' Fifty rounds of pumping and 10 ms sleeps (about 0.5 s) collect
                                  ' the Image instances shown; the HashSet tells them apart by
                                  ' reference.
                                  For i As Integer = 1 To 50
                                      Application.DoEvents()
                                      If pb.Image IsNot Nothing Then frames.Add(pb.Image)
                                      Thread.Sleep(10)
                                  Next
                                  v.Stop()
                                  Assert.True(th.Join(1000))
                                  Assert.False(offThread, v.GetType().Name)
                                  Assert.True(frames.Count > 1, v.GetType().Name) ' a shown frame is not drawn on again
                              Next
                          End Using
                      End Sub)
    End Sub

End Class
