Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports MP3GToolz4.Utilities
Imports MP3GToolz4.Utilities.ConfigOptions

''' <summary>
''' Points the settings store at a file in a temp folder of its own for each test; the tests that
''' change the store share one collection, so they never run side by side.
''' </summary>
<Collection("Settings store")>
Public MustInherit Class SettingsStoreTest
    Implements IDisposable

    ''' <summary>
    ''' Field initialisers run before the constructor body, so this captures the store path as it
    ''' was before the test changed it. Dispose puts it back.
    ''' </summary>
    Private ReadOnly _saved As String = Config.FileName
    ''' <summary>
    ''' Not created here. The store file inside it starts out absent, so the first LoadOptions gives
    ''' the defaults.
    ''' </summary>
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Config.FileName = Path.Combine(Dir, "store", "MP3GToolz.xml")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Config.FileName = _saved
        ' Dir may never have been created by a test, hence the check.
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
    End Sub

    ''' <summary>
    ''' Loads before changing, so fields the change leaves alone keep their stored values.
    ''' Successive Store calls therefore add up.
    ''' </summary>
    Protected Sub Store(ByVal change As Action(Of ToolzOptions))
        Dim o As New ToolzOptions
        o.LoadOptions()
        change(o)
        o.SaveOptions()
    End Sub

    ''' <summary>
    ''' A fresh instance, so assertions see what is on disk, not an object still in memory.
    ''' </summary>
    Protected Shared Function Stored() As ToolzOptions
        Dim o As New ToolzOptions
        o.LoadOptions()
        Return o
    End Function

End Class

Public Class ToolzOptionsTests
    Inherits SettingsStoreTest

    ''' <summary>
    ''' All eleven options as strings in a fixed order, so one Assert.Equal compares them all.
    ''' </summary>
    Private Shared Function Values(ByVal o As ToolzOptions) As String()
        Return {o.AudioBitrate.ToString, o.AudioEncoder.ToString, o.AutoCreateCueText.ToString, o.AutoRenameZip.ToString,
                o.DeleteOldFiles.ToString, o.LastDiscNumber, o.LastOutputFolder, o.NamingFormat,
                o.RecurseFolders.ToString, o.RenameBins.ToString, o.ZipCompressionLevel.ToString}
    End Function

    <Fact>
    Public Sub SavedValuesComeBackInANewInstanceAndAnAbsentStoreGivesTheDefaults()
        Assert.Equal({"128", "MP3", "True", "True", "True", "", "", "DISC-TRACK ARTIST - TITLE", "True", "True", "9"}, Values(Stored()))
        ' Every value differs from its default, so any option that failed to save or load would
        ' show.
        Dim o As New ToolzOptions With {.AudioEncoder = ToolzOptions.defEncoder.OGG, .AudioBitrate = 192, .ZipCompressionLevel = 5,
            .NamingFormat = "ARTIST - TITLE", .LastDiscNumber = "12", .LastOutputFolder = Dir, .AutoCreateCueText = False,
            .AutoRenameZip = False, .DeleteOldFiles = False, .RecurseFolders = False, .RenameBins = False}
        o.SaveOptions()
        Assert.Equal(Values(o), Values(Stored()))
    End Sub

    <Fact>
    Public Sub OptionsDialogShowsTheStoredValuesAndItsOkStoresWhatIsShown()
        Store(Sub(o)
                  o.AudioEncoder = ToolzOptions.defEncoder.OGG
                  o.AudioBitrate = 192
                  o.ZipCompressionLevel = 5
                  o.RenameBins = False
                  o.DeleteOldFiles = False
              End Sub)
        Using f As New Global.MP3GToolz.Options
            f.Show()
            Assert.StartsWith("OGG", Find(Of ComboBox)(f, "cboEncoder").Text)
            Assert.StartsWith("192", Find(Of ComboBox)(f, "cboBitrate").Text)
            Assert.Equal(5, Find(Of ComboBox)(f, "cboZip").SelectedIndex)
            Assert.False(Find(Of CheckBox)(f, "chkAutoRenameBin").Checked)
            Assert.False(Find(Of CheckBox)(f, "chkLeaveFiles").Checked)
            ' RecurseFolders was not changed, so its default True is shown.
            Assert.True(Find(Of CheckBox)(f, "chkRecurse").Checked)
            Find(Of CheckBox)(f, "chkAutoRenameBin").Checked = True
            ' Index 7 must come back as level 7, as index 5 showed level 5: the list index is the
            ' level.
            Find(Of ComboBox)(f, "cboZip").SelectedIndex = 7
            Find(Of Button)(f, "bOK").PerformClick()
        End Using
        Dim back As ToolzOptions = Stored()
        Assert.Equal(ToolzOptions.defEncoder.OGG, back.AudioEncoder)
        Assert.Equal(192, back.AudioBitrate)
        Assert.Equal(7, back.ZipCompressionLevel)
        Assert.True(back.RenameBins)
        Assert.False(back.DeleteOldFiles)
    End Sub

    <Fact>
    Public Sub RipDialogOffersTheTempFolderAndItsOkStoresDiscAndFolder()
        Using d As New Global.MP3GToolz.dRipCDG
            d.Show()
            Dim folder As TextBox = Find(Of TextBox)(d, "TextBox2")
            ' Just showing the dialog already stores this Temp folder as LastOutputFolder.
            Assert.StartsWith(Path.GetDirectoryName(Application.ExecutablePath), folder.Text)
            Assert.EndsWith("Temp", folder.Text)
            Assert.Equal(folder.Text, Stored().LastOutputFolder)
            Find(Of TextBox)(d, "TextBox1").Text = "12"
            folder.Text = Dir
            Find(Of Button)(d, "bOK").PerformClick()
        End Using
        Assert.Equal("12", Stored().LastDiscNumber)
        Assert.Equal(Dir, Stored().LastOutputFolder)
    End Sub

    ''' <summary>
    ''' -1 until a count is reported.
    ''' </summary>
    Private _found As Integer = -1
    Private Sub Status(ByVal filePercent As Integer, ByVal totalPercent As Integer, ByVal operation As String, ByVal elapsedTime As String, ByRef cancelFlag As Boolean)
        ' The test reads the totalPercent of a -4 report as the number of files found.
        If filePercent = -4 Then _found = totalPercent
    End Sub

    <Fact>
    Public Sub AnActionStartedAfterASaveUsesTheNewValues()
        Directory.CreateDirectory(Path.Combine(Dir, "songs", "sub"))
        IO.File.WriteAllText(Path.Combine(Dir, "songs", "a.cdg"), "x")
        IO.File.WriteAllText(Path.Combine(Dir, "songs", "sub", "b.cdg"), "x")
        ' The actions object exists before the save, yet must use RecurseFolders False, so options
        ' are read when ProcessAction runs. Only a.cdg counts, giving 1.
        Dim actions As New ToolzActions(AddressOf Status)
        Store(Sub(o) o.RecurseFolders = False)
        actions.ProcessAction(ToolzActions.defAction.Play_AudioG, Path.Combine(Dir, "songs"))
        Assert.Equal(1, _found)
    End Sub

End Class
