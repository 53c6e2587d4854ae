Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports ZenviMex.IxneVo

Public Class MediaInfoTests

    ''' <summary>From a timer (modal loops keep running it), hands the first visible form that find picks to act.</summary>
    Private Shared Function WhenOpen(ByVal find As Func(Of Form, Boolean), ByVal act As Action(Of Form)) As Windows.Forms.Timer
        ' The timer stops before acting, so act runs only once, even when it starts a modal loop
        ' of its own.
        Dim t As New Windows.Forms.Timer() With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' Only visible forms count, so a form that has been created but not
                               ' yet shown is passed over.
                               Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.Visible AndAlso find(o))
                               If f IsNot Nothing Then t.Stop() : act(f)
                           End Sub
        t.Start()
        Return t
    End Function

    Private Shared Function IsMessageBox(ByVal f As Form) As Boolean
        ' Message boxes are recognised by the name of their form type.
        Return f.GetType().Name = "MessageBoxForm"
    End Function

    Private Shared Sub Pump(ByVal ms As Integer)
        ' Pumps messages for ms milliseconds in 20 ms steps so that timers and queued UI work run
        ' while the test waits, e.g. Pump(1600) makes about 80 rounds.
        Dim until As DateTime = DateTime.Now.AddMilliseconds(ms)
        While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    <Fact>
    Public Sub GetDBInfoAsksTheServerThroughTheDataLayer()
        ' The query on Filename and FilePath is the one DataLayerTests checks as text; no server here, so the
        ' call ends at opening the connection named by the "dsn" setting.
        Dim ex As Exception = Assert.Throws(Of InvalidOperationException)(Function() MediaInfo.GetDBInfo("D:\Songs\a.mp3"))
        ' The three frames show the route from GetDBInfo through DataManager.GetDJMusic to
        ' DataManagerBase.FillDataSet.
        Assert.Contains("DataManagerBase.FillDataSet", ex.StackTrace)
        Assert.Contains("DataManager.GetDJMusic", ex.StackTrace)
        Assert.Contains("MediaInfo.GetDBInfo", ex.StackTrace)
    End Sub

    <Fact>
    Public Sub EditorShowsItsTabsAndItsControlsWorkOnARecord()
        Using t As New IxneVoTempDir, editor As New MediaInfoEditor()
            Dim song As String = t.Audio("song.mp3", 6, 0, 6)
            Dim click As String = Path.Combine(t.Dir, "click.wav")
            ' Builds a 12 s stereo track at 44.1 kHz with a 1 kHz tone during the first 0.03 s of
            ' every 0.5 s, which is 120 clicks a minute, the BPM the end of the test expects.
            Run("ffmpeg", "-v error -f lavfi -i ""aevalsrc=if(lt(mod(t\,0.5)\,0.03)\,sin(2*PI*1000*t)\,0):s=44100:d=12"" -ac 2 """ & click & """")
            editor.Show()
            Dim tabs As TD.SandDock.DocumentContainer = Find(Of TD.SandDock.DocumentContainer)(editor, "DocumentContainer1")
            Assert.Equal({"Track Info", "Advanced", "Track History"}, tabs.TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToArray())

            ' the record as LoadInformation would fill it
            Find(Of TextBox)(editor, "tFilename").Text = song
            ' Six distinct 1×1 bitmaps let Same tell which star image pRating shows.
            For i As Integer = 0 To 5
                Find(Of PictureBox)(editor, "Rating" & i).Image = New Bitmap(1, 1)
            Next
            Find(Of ComboBox)(editor, "tRating").SelectedIndex = 4
            Assert.Same(Find(Of PictureBox)(editor, "Rating4").Image, Find(Of PictureBox)(editor, "pRating").Image)
            ' passing over the stars keeps the rating; a click on the second star picks 1
            Dim mouse = Sub(name As String, button As MouseButtons) GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Find(Of PictureBox)(editor, "pRating"), {New MouseEventArgs(button, 1, 14, 5, 0)})
            mouse("OnMouseMove", MouseButtons.None)
            Assert.Equal(4, Find(Of ComboBox)(editor, "tRating").SelectedIndex)
            mouse("OnMouseDown", MouseButtons.Left)
            Assert.Equal(1, Find(Of ComboBox)(editor, "tRating").SelectedIndex)

            tabs.SelectedIndex = 1
            Find(Of TextBox)(editor, "tFilename").Text = "notes.txt"
            Find(Of Button)(editor, "bPlay").PerformClick() ' a file no player takes plays nothing
            Find(Of TextBox)(editor, "tFilename").Text = song
            FilePlayerFactory.InitBass()
            ' With BASS initialised, Play now opens the 6 s song.
            Find(Of Button)(editor, "bPlay").PerformClick()
            ' After about 1.6 s of pumping, the seek bar sits at 1 or 2 of a maximum of 6.
            Pump(1600)
            Dim seek As TrackBar = Find(Of TrackBar)(editor, "TrackBar1")
            Assert.True(seek.Enabled)
            Assert.InRange(seek.Value, 1, 2)
            Assert.Equal(6, seek.Maximum)
            ' Each button takes the current position: the In fields hold it and the Out fields
            ' hold the time left, e.g. at 1.6 s, 6 − 1.6 = 4.4 s, which matches the ranges checked
            ' below.
            For Each name As String In {"CueIn", "CueOut", "PostIn", "PostOut"}
                Find(Of Button)(editor, "b" & name).PerformClick()
            Next
            Assert.InRange(Single.Parse(Find(Of TextBox)(editor, "tCueIn").Text), 1.5F, 3.0F)
            Assert.InRange(Single.Parse(Find(Of TextBox)(editor, "tCueOut").Text), 3.0F, 4.5F)
            Assert.InRange(Single.Parse(Find(Of TextBox)(editor, "tPostIn").Text), 1.5F, 3.0F)
            Assert.InRange(Single.Parse(Find(Of TextBox)(editor, "tPostOut").Text), 3.0F, 4.5F)
            Find(Of Button)(editor, "bStop").PerformClick()
            Pump(300)
            ' Stopping disables seeking and shows "Stopped" in the time label.
            Assert.False(seek.Enabled)
            Assert.Equal("Stopped", Find(Of Label)(editor, "lTime").Text)

            tabs.SelectedIndex = 0
            ' Drives the Open dialog from a timer, which keeps running in bBrowse's modal loop:
            ' the editable combo box gets the path, then its Open button is pressed.
            Using picker As Windows.Forms.Timer = WhenOpen(Function(f) f.Text = "Open", Sub(f)
                                                                                   f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = click
                                                                                   f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                                                               End Sub)
                Find(Of Button)(editor, "bBrowse").PerformClick()
            End Using
            Assert.Equal(click, Find(Of TextBox)(editor, "tFilename").Text)

            tabs.SelectedIndex = 1
            ' Play now plays the chosen file
            Find(Of Button)(editor, "bPlay").PerformClick()
            Pump(600)
            ' A maximum of 12 shows that the 12 s click file is loaded now, not the song.
            Assert.Equal(12, seek.Maximum)
            Find(Of Button)(editor, "bStop").PerformClick()
            ' Any message box shown during detection is closed so that the button click returns.
            Using failed As Windows.Forms.Timer = WhenOpen(AddressOf IsMessageBox, Sub(f) f.Close())
                Find(Of Button)(editor, "bDetectBPM").PerformClick()
            End Using
            Assert.Equal("120", Find(Of TextBox)(editor, "tBPM").Text)
            editor.Close()
            ' BASS is shut down only after the editor has closed.
            FilePlayerFactory.TerminateBass()
        End Using
    End Sub

    <Fact>
    Public Sub ShowEditDialogReturnsOnOKAndOnCancel()
        Dim shownIncNo As Integer = 0
        ' Not reset between buttons, so a count of 1 after both rounds means OK showed one box and
        ' Cancel showed none.
        Dim messages As Integer = 0
        For Each button As String In {"bOK", "bCancel"}
            ' One timer records the shown editor's IncNo and presses the button, while the other
            ' closes and counts message boxes.
            Using closer As Windows.Forms.Timer = WhenOpen(Function(f) TypeOf f Is MediaInfoEditor, Sub(f)
                                                                                                   shownIncNo = CType(f, MediaInfoEditor).IncNo.Value
                                                                                                   Find(Of Button)(f, button).PerformClick()
                                                                                               End Sub),
                  box As Windows.Forms.Timer = WhenOpen(AddressOf IsMessageBox, Sub(f)
                                                                                    messages += 1
                                                                                    f.Close()
                                                                                End Sub)
                ' Returns once the timer presses the button; the 7 passed here is expected as the
                ' editor's IncNo.
                MediaInfo.ShowEditDialog(7, Nothing)
                Assert.Equal(7, shownIncNo)
                ' OK shows the chosen rating in a message box; Cancel shows none
                Assert.Equal(1, messages)
            End Using
        Next
    End Sub

End Class
