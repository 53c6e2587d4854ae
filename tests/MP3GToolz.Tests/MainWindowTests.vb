Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit

Public Class MainWindowTests
    Inherits MainFormTest

    ''' <summary>
    ''' Registry path under ClassesRoot where the folder verb is expected.
    ''' </summary>
    Private Const Verb As String = "Folder\Shell\MP3+G Toolz .NET 4"

    <Fact>
    Public Sub OptionsOkStoresAndRegistersTheVerbAndItsLinkShowsTheRenameHelp()
        Registry.ClassesRoot.CreateSubKey("Folder\Shell").Close() ' present on every Windows
        ' Saving the options is expected to remove this key, as the later assert checks.
        Registry.ClassesRoot.CreateSubKey("Folder\Shell\ZipRename").Close() ' an old entry, with the ones before it absent
        Start(Dir)
        Dim help As String = Nothing, asked As Boolean = False
        ' The tick callback drives the modal dialogs in steps: it clicks the help link once
        ' Options is open, reads and closes the message box that follows, then unchecks recursion
        ' and presses OK.
        EachTick(Function()
                     Dim box As Form = OpenForm(Function(f) f.GetType().Name = "MessageBoxForm")
                     If box IsNot Nothing Then
                         ' The message is read by reflection from the private msgbox_text field
                         ' and joined to the title with ": ", e.g. "Renaming Help: Artist =
                         ' ARTIST…".
                         help = box.Text & ": " & CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                         box.Controls.OfType(Of Button).First().PerformClick()
                         Return False
                     End If
                     Dim opts As Form = OpenForm(Function(f) TypeOf f Is Global.MP3GToolz.Options)
                     ' And binds tighter than Or, so this waits while Options is not open, or
                     ' while the link has been clicked but no help has been captured yet.
                     If opts Is Nothing Or asked And help Is Nothing Then Return False
                     If Not asked Then ' the message box is modal: clicked after this tick
                         asked = True
                         ' BeginInvoke queues the click on the form's thread, so this tick returns
                         ' before the modal box opens.
                         opts.BeginInvoke(Sub() ClickLink(Find(Of LinkLabel)(opts, "lnkHelpRename")))
                         Return False
                     End If
                     ' This unchecked box is the change that the stored settings must show as
                     ' RecurseFolders False.
                     Find(Of CheckBox)(opts, "chkRecurse").Checked = False
                     Find(Of Button)(opts, "bOK").PerformClick()
                     Return True
                 End Function)
        ' The click opens Options modally; the tick callback handles it, and PerformClick returns
        ' after OK.
        Ctl(Of Button)("bOptions").PerformClick()
        Assert.False(Stored().RecurseFolders)
        Assert.EndsWith("Renaming Help: Artist = ARTIST" & vbCrLf & "Title = TITLE" & vbCrLf & "Disc Number = DISC" & vbCrLf & "Track Number = TRACK" & vbCrLf & vbCrLf & "Recommended Format: " & vbCrLf & "DISC-TRACK ARTIST - TITLE", help)
        Using command As RegistryKey = Registry.ClassesRoot.OpenSubKey(Verb & "\command")
            ' Expected command: the quoted path of MP3GToolz.exe in the program directory, joined
            ' with "/", then /Folder and the quoted "%l".
            Assert.Equal("""" & Path.GetDirectoryName(Environment.GetCommandLineArgs(0)) & "/MP3GToolz.exe"" /Folder ""%l""", command.GetValue(""))
        End Using
        Assert.Null(Registry.ClassesRoot.OpenSubKey("Folder\Shell\ZipRename"))
        ' Removed so that later runs start without the verb.
        Registry.ClassesRoot.DeleteSubKeyTree(Verb)
    End Sub

    <Fact>
    Public Sub AboutShowsTheProgramFilesNameVersionAndCopyright()
        Start(Dir)
        Dim texts As String() = Nothing
        EachTick(Function()
                     ' The About box is recognised as the form owned by Main.
                     Dim about As Form = OpenForm(Function(f) f.Owner Is Main)
                     If about Is Nothing Then Return False
                     texts = {about.Text}.Concat(about.Controls.Cast(Of Control).Select(Function(c) c.Text)).ToArray()
                     CType(about.AcceptButton, Button).PerformClick()
                     Return True
                 End Function)
        Ctl(Of Button)("bAbout").PerformClick()
        ' The expected values come from the version resource of the running executable.
        Dim file As FileVersionInfo = FileVersionInfo.GetVersionInfo(Application.ExecutablePath)
        Assert.Equal({"About " & Application.ProductName, file.ProductName, "Version " & file.FileVersion, file.LegalCopyright, "OK"}, texts)
    End Sub

    <Fact>
    Public Sub HelpAsksTheViewerForTheHelpFileBesideTheProgram()
        Dim record As String = Path.Combine(Dir, "hhctrl.log")
        ' The variable names the file where the help call is recorded; the assert below reads it
        ' back.
        Environment.SetEnvironmentVariable("HHCTRL_LOG", record)
        Start(Dir)
        Ctl(Of Button)("bHelp").PerformClick()
        ' Expected record: the chm path beside the program, a tab, then 1.
        Assert.Equal(Path.Combine(ProgramDir, "MP3GToolz.chm") & vbTab & "1", IO.File.ReadAllText(record).TrimEnd())
        ' The quick-help picture is clicked by raising its protected OnClick.
        Raise(Ctl(Of PictureBox)("pQuickHelp"), "OnClick", EventArgs.Empty)
        ' The quick-help browser must show a topic inside the same chm, with its spaces written as
        ' %20.
        Assert.Equal("mk:@MSITStore:" & Path.Combine(ProgramDir, "MP3GToolz.chm") & "::/Converting%20Zip%20or%20Audio+G%20files.html", CType(OpenForm(Function(f) TypeOf f Is Global.MP3GToolz.fQuickHelp), Global.MP3GToolz.fQuickHelp).wb1.Text)
    End Sub

    ' Mono 6.8 (Debian) never hands an address to xdg-open: Process.Start(url) throws Win32Exception
    ' "Cannot find the specified file" (mono/mono#19836), so these wait for a runtime that does.
    Private Const NoOpener As String = "Mono 6.8 Process.Start(url) does not run xdg-open (mono/mono#19836)"

    <Fact(Skip:=NoOpener)>
    Public Sub WebsiteLinksAndAdvertsOpenTheirAddress()
        Start(Dir)
        ClickLink(Ctl(Of LinkLabel)("lnkWebsite"))
        For Each ad As String In {"PicAd", "PicAd3", "PicAd4"}
            Raise(Ctl(Of PictureBox)(ad), "OnClick", EventArgs.Empty)
        Next
        Using o As New Global.MP3GToolz.Options
            o.Show()
            ClickLink(Find(Of LinkLabel)(o, "lWebsite"))
        End Using
        ' Five openings: the main window link and the three adverts lead to one address, then the
        ' Options link leads to another.
        Assert.Equal(Enumerable.Repeat("http://www.vendor.example/", 4).Append("http://www.karaoke-tools.example/"), Opened(5))
    End Sub

    <Fact(Skip:=NoOpener)>
    Public Sub CheckForAnUpdateOpensTheAddressAndExitsTheProgram()
        Start(Dir)
        RunAction("Check for an update to this software")
        Assert.Equal({"http://www.vendor.example/"}, Opened(1))
        ' Exiting is checked as Main disposed and no form left open.
        Assert.True(Main.IsDisposed)
        Assert.Empty(Application.OpenForms)
    End Sub

End Class
