Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' The main form started on a path as the program starts it (ProcessCommandLine before Show) and
''' driven through its controls; every form left open is closed on Dispose.
''' </summary>
Public MustInherit Class MainFormTest
    Inherits SettingsStoreTest
    Implements IDisposable

    ''' <summary>The program's folder in a test: the test host's, where Temp and the .Log.txt go.</summary>
    Protected Shared ReadOnly ProgramDir As String = Path.GetDirectoryName(Application.ExecutablePath)
    Protected Main As Global.MP3GToolz.MP3GToolz

    Protected Sub Start(ByVal target As String)
        Main = New Global.MP3GToolz.MP3GToolz
        Main.GetType().GetMethod("ProcessCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main, {target})
        Main.Show()
        Application.DoEvents()
    End Sub

    Protected Function Ctl(Of T As Control)(ByVal name As String) As T
        Return Find(Of T)(Main, name)
    End Function

    Protected Function Field(ByVal name As String) As Object
        Return Main.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main)
    End Function

    Protected Sub RunAction(ByVal action As String)
        Dim list As ListBox = Ctl(Of ListBox)("ListBox1")
        list.SelectedIndex = list.Items.IndexOf(action)
        Ctl(Of Button)("bStart").PerformClick()
    End Sub

    ''' <summary>Pumps messages until the condition holds, for at most 10 s.</summary>
    Protected Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim limit As Date = Now.AddSeconds(10)
        While Not condition() AndAlso Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

    ''' <summary>A karaoke zip "song.zip": a tone of the given seconds as MP3 and a blank .cdg.</summary>
    Protected Function KaraokeZip(ByVal seconds As Integer) As String
        Dim src As String = Path.Combine(Dir, "src")
        Directory.CreateDirectory(src)
        Dim p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -y -f lavfi -i sine=frequency=440:duration=" & seconds & " -ac 2 """ & Path.Combine(src, "Track01.mp3") & """") With {.UseShellExecute = False})
        p.WaitForExit()
        IO.File.WriteAllBytes(Path.Combine(src, "Track01.cdg"), New Byte(7200 * seconds - 1) {})
        Dim zip As String = Path.Combine(Dir, "song.zip")
        Call New FastZip().CreateZip(zip, src, False, "")
        Return zip
    End Function

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            f.Close()
        Next
        MyBase.Dispose()
    End Sub

End Class

Public Class PlayerFormTests
    Inherits MainFormTest

    <Fact>
    Public Sub PlayAudioGPlaysTheZipInThePlayerPanelAndClosingLogsAndEmptiesTemp()
        Dim temp As String = Path.Combine(ProgramDir, "Temp"), log As String = Application.ExecutablePath & ".Log.txt"
        Directory.CreateDirectory(temp)
        IO.File.WriteAllText(Path.Combine(temp, "old.cdg"), "")
        Start(KaraokeZip(5))
        RunAction("Play Audio+G")
        Assert.Equal({"song.cdg", "song.mp3"}, Directory.GetFiles(temp).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
        Dim vis As Form = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "CD+G Output Window")
        Assert.True(Ctl(Of Panel)("pPlay").Visible)
        Assert.False(Ctl(Of Panel)("pStatus").Visible)
        Dim time As Label = Ctl(Of Label)("lTime")
        Assert.True(WaitFor(Function() time.Text Like "+00:01 -00:0#  00:05"), time.Text)
        Assert.True(Ctl(Of TrackBar)("tbVolume").Enabled AndAlso Ctl(Of Panel)("pEQ").Enabled)
        Dim player As ZenviMex.IxneVo.iFilePlayer = CType(Field("Player"), ZenviMex.IxneVo.iFilePlayer)
        Assert.Same(Find(Of PictureBox)(vis, "picVis"), player.VideoOutput)

        Dim key As TrackBar = Ctl(Of TrackBar)("tbKey"), volume As TrackBar = Ctl(Of TrackBar)("tbVolume")
        Dim press = Sub(tb As TrackBar, k As Keys) GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tb, {New KeyEventArgs(k)})
        press(key, Keys.Right)
        press(key, Keys.Right)
        Assert.Equal(2S, player.AudioKey)
        press(volume, Keys.Left)
        Assert.Equal(99S, player.StreamVolume)
        Ctl(Of LinkLabel)("lnkKeyReset").GetType().GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl(Of LinkLabel)("lnkKeyReset"), {New LinkLabelLinkClickedEventArgs(Nothing)})
        Assert.Equal(0S, player.AudioKey)

        Ctl(Of Button)("bStop").PerformClick()
        Assert.True(WaitFor(Function() time.Text = "Stopped" AndAlso Ctl(Of Button)("bPlay").Enabled))
        Assert.False(volume.Enabled)
        Ctl(Of Button)("bPlay").PerformClick()
        Assert.True(WaitFor(Function() time.Text.StartsWith("+00:00")), time.Text)
        Assert.True(volume.Enabled)

        Main.Close()
        Assert.Empty(Directory.GetFiles(temp))
        Assert.Contains("Selected Action: Play Audio+G", IO.File.ReadAllText(log))
        Directory.Delete(temp)
        IO.File.Delete(log)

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
