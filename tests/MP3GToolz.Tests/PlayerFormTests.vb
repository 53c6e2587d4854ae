Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' The main form started on a path as the program starts it (ProcessCommandLine before Show) and
''' driven through its controls; forms left open, Temp and the log beside the program are removed on Dispose.
''' </summary>
Public MustInherit Class MainFormTest
    Inherits SettingsStoreTest
    Implements IDisposable

    ''' <summary>The program's folder in a test is the test host's: Temp and the .Log.txt go there.</summary>
    Protected Shared ReadOnly ProgramDir As String = Path.GetDirectoryName(Application.ExecutablePath)
    ''' <summary>
    ''' Both paths come from the executable path, so every test of this class shares one Temp folder
    ''' and one log file. Dispose removes both after each test.
    ''' </summary>
    Protected Shared ReadOnly Temp As String = Path.Combine(ProgramDir, "Temp"), Log As String = Application.ExecutablePath & ".Log.txt"
    Protected Main As Global.MP3GToolz.MP3GToolz

    ''' <summary>
    ''' The base constructor only points the settings store inside Dir, so Dir is created here. The
    ''' xdg-open log path is set before any form opens, so the file Opened reads lies inside Dir and
    ''' is deleted with it.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Dir)
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", Path.Combine(Dir, "xdg-open.log"))
    End Sub

    ''' <summary>
    ''' Show leaves messages queued. One DoEvents lets the form handle them before a test reads its
    ''' controls.
    ''' </summary>
    Protected Sub Start(ByVal target As String)
        Main = ProgramStartTests.Open(target)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Looks through Main's whole control tree by name, so Start must have set Main first. An
    ''' unknown name fails inside Find when it takes element 0 of an empty array.
    ''' </summary>
    Protected Function Ctl(Of T As Control)(ByVal name As String) As T
        Return Find(Of T)(Main, name)
    End Function

    ''' <summary>
    ''' Selects the list item whose text equals action and clicks bStart as a user would. An unknown
    ''' action gives IndexOf -1, which leaves nothing selected.
    ''' </summary>
    Protected Sub RunAction(ByVal action As String)
        Dim list As ListBox = Ctl(Of ListBox)("ListBox1")
        list.SelectedIndex = list.Items.IndexOf(action)
        Ctl(Of Button)("bStart").PerformClick()
    End Sub

    ''' <summary>Raises a control's event as a click or key does (its On... method).</summary>
    Protected Shared Sub Raise(ByVal c As Control, ByVal onEvent As String, ByVal e As EventArgs)
        ' NonPublic with Instance also finds protected On... methods inherited from Control. A
        ' misspelt name gives Nothing, and the call then fails.
        c.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {e})
    End Sub

    Protected Shared Sub ClickLink(ByVal link As Control)
        ' The event carries no Link, so it only suits handlers that ignore which link was clicked.
        Raise(link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
    End Sub

    ''' <summary>Calls act on each tick of a timer until it returns True: it answers modal dialogs.</summary>
    Protected Sub EachTick(ByVal act As Func(Of Boolean))
        ' This is the Windows Forms timer, so Tick runs on the UI thread even while a modal
        ' dialog's own message loop is running.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Try
                                   ' A False result keeps the timer going, so act is tried again
                                   ' every 100 ms until the dialog it waits for has appeared.
                                   If act() Then t.Stop()
                               Catch ex As Exception ' closes the dialogs so that the test goes on to fail
                                   t.Stop()
                                   ' ToArray takes a copy first, because closing a form removes it
                                   ' from OpenForms during the loop. Main stays open so the test
                                   ' can still read it.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot Main).ToArray()
                                       f.Close()
                                   Next
                               End Try
                           End Sub
        ' Must be called before the code that shows the dialog, since that call blocks until the
        ' dialog closes.
        t.Start()
    End Sub

    Protected Shared Function OpenForm(ByVal which As Func(Of Form, Boolean)) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(which)
    End Function

    ''' <summary>Pumps messages until the condition holds, for at most 10 s.</summary>
    Protected Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim limit As Date = Now.AddSeconds(10)
        ' The condition is checked once more after the loop, so a condition that became true at
        ' the limit still counts. On timeout this returns False instead of throwing.
        While Not condition() AndAlso Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

    ''' <summary>The addresses given to the browser (stubs/bin/xdg-open), once count are there.</summary>
    Protected Shared Function Opened(ByVal count As Integer) As String()
        Dim file As String = Environment.GetEnvironmentVariable("XDG_OPEN_LOG")
        WaitFor(Function() IO.File.Exists(file) AndAlso IO.File.ReadAllLines(file).Length >= count)
        Return IO.File.ReadAllLines(file)
    End Function

    ''' <summary>A karaoke zip "song.zip": a tone of the given seconds as MP3 and a blank .cdg.</summary>
    Protected Function KaraokeZip(ByVal seconds As Integer) As String
        Dim src As String = Path.Combine(Dir, "src")
        Directory.CreateDirectory(src)
        ' ffmpeg generates a 440 Hz stereo sine tone of the given length. Run asserts exit code 0,
        ' so a missing or failing ffmpeg stops the test here.
        Run("ffmpeg", "-v error -y -f lavfi -i sine=frequency=440:duration=" & seconds & " -ac 2 """ & Path.Combine(src, "Track01.mp3") & """")
        ' A zero-filled array of 7200 × seconds bytes: 5 seconds gives 36000 bytes.
        IO.File.WriteAllBytes(Path.Combine(src, "Track01.cdg"), New Byte(7200 * seconds - 1) {})
        Dim zip As String = Path.Combine(Dir, "song.zip")
        ' The zip is written beside src, not in it. With no recursion, only the two files directly
        ' in src go into it.
        Call New FastZip().CreateZip(zip, src, False, "")
        Return zip
    End Function

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' The base Dispose runs last, so Config.FileName still points at the test's store while
        ' these forms close.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            f.Close()
        Next
        If Directory.Exists(Temp) Then Directory.Delete(Temp, True)
        IO.File.Delete(Log)
        MyBase.Dispose()
    End Sub

End Class

Public Class PlayerFormTests
    Inherits MainFormTest

    <Fact>
    Public Sub PlayAudioGPlaysTheZipInThePlayerPanelAndClosingLogsAndEmptiesTemp()
        ' old.cdg is placed in Temp first. The assertion that only song.cdg and song.mp3 remain
        ' then checks that the action clears Temp before unpacking.
        Directory.CreateDirectory(Temp)
        IO.File.WriteAllText(Path.Combine(Temp, "old.cdg"), "")
        ' A 5-second song: after one second the label must read elapsed +00:01, a one-digit
        ' remaining time (# is any digit) and total 00:05.
        Start(KaraokeZip(5))
        RunAction("Play Audio+G")
        ' The unpacked files take the zip's name "song", not the entry names Track01.
        Assert.Equal({"song.cdg", "song.mp3"}, Directory.GetFiles(Temp).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
        ' vis is kept so the window can be checked again after Main has closed.
        Dim vis As Form = OpenForm(Function(f) f.Text = "CD+G Output Window")
        Assert.True(Ctl(Of Panel)("pPlay").Visible)
        Assert.False(Ctl(Of Panel)("pStatus").Visible)
        Assert.Single(Ctl(Of ListView)("ListView1").Items.Cast(Of ListViewItem).Where(Function(i) i.SubItems(2).Text = "Operation Complete"))
        Dim time As Label = Ctl(Of Label)("lTime")
        Assert.True(WaitFor(Function() time.Text Like "+00:01 -00:0#  00:05"), time.Text)
        Dim key As TrackBar = Ctl(Of TrackBar)("tbKey"), volume As TrackBar = Ctl(Of TrackBar)("tbVolume")
        Assert.True(volume.Enabled AndAlso Ctl(Of Panel)("pEQ").Enabled)
        ' Player is a non-public field, read by reflection so the test can check the key, the
        ' volume and the picture box it draws into.
        Dim player As ZenviMex.IxneVo.iFilePlayer = CType(Main.GetType().GetField("Player", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main), ZenviMex.IxneVo.iFilePlayer)
        Assert.Same(Find(Of PictureBox)(vis, "picVis"), player.VideoOutput)

        ' The assertions expect one step per key: two Right presses give key 2, and one Left on
        ' volume gives 99.
        Raise(key, "OnKeyDown", New KeyEventArgs(Keys.Right))
        Raise(key, "OnKeyDown", New KeyEventArgs(Keys.Right))
        Assert.Equal(2S, player.AudioKey)
        Raise(volume, "OnKeyDown", New KeyEventArgs(Keys.Left))
        Assert.Equal(99S, player.StreamVolume)
        ClickLink(Ctl(Of LinkLabel)("lnkKeyReset"))
        Assert.Equal(0S, player.AudioKey)

        Ctl(Of Button)("bStop").PerformClick()
        ' While stopped, bPlay must be enabled and the volume slider disabled; Play enables the
        ' slider again and restarts at +00:00.
        Assert.True(WaitFor(Function() time.Text = "Stopped" AndAlso Ctl(Of Button)("bPlay").Enabled))
        Assert.False(volume.Enabled)
        Ctl(Of Button)("bPlay").PerformClick()
        Assert.True(WaitFor(Function() time.Text.StartsWith("+00:00")), time.Text)
        Assert.True(volume.Enabled)

        ' Closing Main must empty Temp, leaving the folder itself, and write the chosen action to
        ' the log beside the program.
        Main.Close()
        Assert.Empty(Directory.GetFiles(Temp))
        Assert.Contains("Selected Action: Play Audio+G", IO.File.ReadAllText(Log))

        ' The bounds are set on the closed-out window, and a new fVis must come back at the same
        ' bounds. The saved location sits under fVisLocation, which Dispose does not reach, so it
        ' is deleted here.
        Dim bounds As New Drawing.Rectangle(40, 50, 320, 240)
        vis.Bounds = bounds
        vis.Close()
        Using again As New Global.MP3GToolz.fVis
            again.Show()
            Assert.Equal(bounds, again.Bounds)
            again.Close()
        End Using
        DeleteSetting(vis.ProductName, "fVisLocation")
    End Sub

End Class
