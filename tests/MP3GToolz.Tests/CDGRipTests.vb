Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports MP3GToolz4.Utilities

' CD+G To Bin and To Audio+G through ToolzActions.ProcessAction as the main form calls it after the
' dRipCDG dialog, on a stand-in CD drive: a folder named in BASSCD_DRIVES (read by the BASS stand-in at
' each call) holding Track01.cda and Track02.cda of generated 2448-byte frames.
Public Class CDGRipTests
    Inherits SettingsStoreTest

    Private ReadOnly Drive As String = Path.Combine(Dir, "cd")
    Private ReadOnly Disc As String = Path.Combine(Dir, "out", "SC99")
    Private ReadOnly Frames As New List(Of Byte())
    Private ReadOnly Reports As New List(Of String)
    Private CancelAt As String = Nothing

    Public Sub New()
        ProgramConfig.Use()
        Directory.CreateDirectory(Drive)
        Dim rnd As New Random(18)
        For t As Integer = 1 To 2
            Dim frame(2448 * 75 * t - 1) As Byte
            rnd.NextBytes(frame)
            IO.File.WriteAllBytes(Path.Combine(Drive, "Track0" & t & ".cda"), frame)
            Frames.Add(frame)
        Next
        Environment.SetEnvironmentVariable("BASSCD_DRIVES", Drive)
        Store(Sub(o)
                  o.LastDiscNumber = "SC99"
                  o.LastOutputFolder = Path.Combine(Dir, "out")
              End Sub)
    End Sub

    Private Sub Status(ByVal filePercent As Integer, ByVal totalPercent As Integer, ByVal operation As String, ByVal elapsedTime As String, ByRef cancelFlag As Boolean)
        Reports.Add(filePercent & " " & operation & " " & elapsedTime)
        If operation = CancelAt Then cancelFlag = True
    End Sub

    Private Sub Rip(ByVal action As ToolzActions.defAction)
        Call New ToolzActions(AddressOf Status).ProcessAction(action, Drive)
    End Sub

    <Fact>
    Public Sub CDGToBinRipsEachTrackToTheDiscFolderByteForByteWithProgressAndSpeed()
        Rip(ToolzActions.defAction.CDG_To_Bin)
        For t As Integer = 1 To 2
            Assert.Equal(Frames(t - 1), IO.File.ReadAllBytes(Path.Combine(Disc, "SC99-0" & t & ".bin")))
            Assert.Contains(Reports, Function(r) r Like "100 Ripping: Track0" & t & ".cda *Speed: #*x")
        Next
    End Sub

    ' The bins are renamed from the lookup service (RenameBins is on); with none on the setting's port
    ' nothing is renamed.
    <Fact>
    Public Sub CDGToAudioGGivesTheSubcodeAsCdgAndAnMp3PerTrack()
        Rip(ToolzActions.defAction.CDG_To_AudioG)
        For t As Integer = 1 To 2
            Dim frames As Byte() = Me.Frames(t - 1)
            Dim subcode As Byte() = Enumerable.Range(0, frames.Length \ 2448).SelectMany(Function(i) frames.Skip(i * 2448 + 2352).Take(96)).ToArray()
            Assert.Equal(subcode, IO.File.ReadAllBytes(Path.Combine(Disc, "SC99-0" & t & ".cdg")))
            Assert.True(New FileInfo(Path.Combine(Disc, "SC99-0" & t & ".mp3")).Length > 0)
        Next
    End Sub

    ' A cancel during the rip ends the job: no follow-up action starts over the output folder.
    <Fact>
    Public Sub ACancelDuringTheRipStopsTheFollowUpActions()
        CancelAt = "Ripping: Track01.cda"
        For Each action In {ToolzActions.defAction.CDG_To_Bin, ToolzActions.defAction.CDG_To_AudioG, ToolzActions.defAction.CDG_To_Zip}
            Reports.Clear()
            Rip(action)
            Assert.Single(Reports, Function(r) r.StartsWith("-1 "))
        Next
    End Sub

    ' A track that can't be read throws; its output is closed all the same, so nothing holds the file.
    <Fact>
    Public Sub AFailedRipLeavesItsOutputFree()
        IO.File.WriteAllBytes(Path.Combine(Drive, "Track01.cda"), New Byte(99) {})
        Assert.ThrowsAny(Of Exception)(Sub() Rip(ToolzActions.defAction.CDG_To_Bin))
        IO.File.Open(Path.Combine(Disc, "SC99-01.bin"), FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    ' A message box would hold the test here.
    <Fact>
    Public Sub OptionsAudioPageListsTheStandInDriveThatReadsCDG()
        Using f As New Global.MP3GToolz.Options
            f.Show()
            Dim link As LinkLabel = Find(Of LinkLabel)(f, "lAudio")
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
            Assert.Equal({Drive & " CD folder cd", "    Read CD+G: True", "    Read CD+G (Interlaced): False"},
                         Find(Of ListBox)(f, "lstCDGRip").Items.Cast(Of String)())
        End Using
    End Sub

End Class
