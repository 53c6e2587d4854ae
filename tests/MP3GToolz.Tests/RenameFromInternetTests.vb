Imports System.IO
Imports MP3GToolz4.Utilities
Imports Xunit

' Rename Files from Internet and the bin renames of Bin To Audio+G, through ToolzActions.ProcessAction
' as the main form calls it, with the lookup service (stubs/WebRename) started on the port of the
' WebRenameUrl setting (App.config) and answering from a catalogue made here.
Public Class RenameFromInternetTests
    Inherits SettingsStoreTest
    Implements IDisposable

    ''' <summary>
    ''' A python3 process serving the catalogue. It is killed in Dispose.
    ''' </summary>
    Private ReadOnly Service As Process
    ''' <summary>
    ''' Each operation text passed to Status, in order of arrival.
    ''' </summary>
    Private ReadOnly Reports As New List(Of String)

    Public Sub New()
        ' Must run before AppSettings is read. Otherwise the host's .config is read and
        ' WebRenameUrl is not in it.
        ProgramConfig.Use()
        Directory.CreateDirectory(Dir)
        Dim catalogue As String = Path.Combine(Dir, "catalogue.txt")
        ' Each line holds, separated by tabs, a key, artist, title, disc and track. With
        ' DISC-TRACK ARTIST - TITLE, "SC8101-05" becomes "SC01-05 AC-DC - Back In Black": "/"
        ' turns to "-" and track 5 becomes 05. The third entry has no artist.
        File.WriteAllText(catalogue, "SC8101-05" & vbTab & "AC/DC" & vbTab & "Back In Black" & vbTab & "SC01" & vbTab & "5" & vbLf &
                                     "abba waterloo" & vbTab & "ABBA" & vbTab & "Waterloo" & vbTab & "SC02" & vbTab & "12" & vbLf &
                                     "SC8101-04" & vbTab & "" & vbTab & "Highway To Hell" & vbTab & "SC01" & vbTab & "4" & vbLf)
        Dim url As New Uri(Configuration.ConfigurationManager.AppSettings("WebRenameUrl"))
        Dim script As String = Path.Combine(Path.GetDirectoryName(GetType(RenameFromInternetTests).Assembly.Location), "webrename.py")
        ' UseShellExecute False starts python3 directly from the PATH, with the script, the
        ' catalogue and the port from the setting.
        Service = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" ""{1}"" {2}", script, catalogue, url.Port)) With {.UseShellExecute = False})
        ' Tries to connect up to 50 times, 100 ms apart, about 5 s in all. The first connection
        ' that succeeds shows the service is listening. If none does, the loop just ends and the
        ' tests fail later.
        For i As Integer = 1 To 50
            Try
                Using client As New Net.Sockets.TcpClient(url.Host, url.Port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Stopped before the base Dispose deletes Dir, which holds the catalogue the service
        ' reads.
        Service.Kill()
        Service.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Matches the status callback of ToolzActions. cancelFlag is never set, so actions run to
    ''' their end.
    ''' </summary>
    Private Sub Status(ByVal filePercent As Integer, ByVal totalPercent As Integer, ByVal operation As String, ByVal elapsedTime As String, ByRef cancelFlag As Boolean)
        Reports.Add(operation)
    End Sub

    ' Makes a folder of files (a .bin or .cda gets one second of silent 2448-byte blocks) and runs the action on it.
    Private Function Run(ByVal action As ToolzActions.defAction, ByVal renameBins As Boolean, ByVal ParamArray files As String()) As String
        ' Every call gets its own folder, so the two runs in one test never see each other's
        ' files.
        Dim songs As String = Path.Combine(Dir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(songs)
        For Each name As String In files
            ' A .bin or .cda file gets 2448 × 75 = 183600 zero bytes. Any other name gives an
            ' upper bound of -1, which makes an empty file.
            File.WriteAllBytes(Path.Combine(songs, name), New Byte(If(name.EndsWith(".bin") Or name.EndsWith(".cda"), 2448 * 75, 0) - 1) {})
        Next
        Store(Sub(o)
                  o.NamingFormat = "DISC-TRACK ARTIST - TITLE"
                  o.RenameBins = renameBins
              End Sub)
        Call New ToolzActions(AddressOf Status).ProcessAction(action, songs)
        Return songs
    End Function

    <Fact>
    Public Sub RenameFilesFromInternetRenamesTheZipsTheServiceKnowsByTheNamingFormat()
        ' Of the four zips, only the two catalogue entries with an artist are renamed and
        ' reported. SC8101-04, whose entry has a blank artist, and the unknown one keep their
        ' names.
        Dim songs As String = Run(ToolzActions.defAction.Rename_Files_From_Internet, True, "SC8101-04.zip", "SC8101-05.zip", "abba waterloo.zip", "unknown song.zip")
        Dim names As String() = Directory.GetFiles(songs, "*.zip").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
        Assert.Equal({"SC01-05 AC-DC - Back In Black.zip", "SC02-12 ABBA - Waterloo.zip", "SC8101-04.zip", "unknown song.zip"}, names)
        Assert.Equal({"Renamed To: SC01-05 AC-DC - Back In Black.zip", "Renamed To: SC02-12 ABBA - Waterloo.zip"},
                     Reports.Where(Function(r) r.StartsWith("Renamed To:")).OrderBy(Function(r) r).ToArray())
    End Sub

    ' The rename needs IsOnline (the wininet stand-in) to find this machine's network connection.
    <Fact>
    Public Sub BinToAudioGRenamesTheBinFromTheServiceOnlyWithRenameBins()
        ' With RenameBins the .cdg takes the service's name; without it, the bin's own name.
        Dim songs As String = Run(ToolzActions.defAction.Bin_To_AudioG, True, "SC8101-05.bin")
        Assert.True(File.Exists(Path.Combine(songs, "SC01-05 AC-DC - Back In Black.cdg")))
        Assert.False(File.Exists(Path.Combine(songs, "SC8101-05.cdg")))

        songs = Run(ToolzActions.defAction.Bin_To_AudioG, False, "SC8101-05.bin")
        Assert.True(File.Exists(Path.Combine(songs, "SC8101-05.cdg")))
        Assert.False(File.Exists(Path.Combine(songs, "SC01-05 AC-DC - Back In Black.cdg")))
    End Sub

    ' CD+G To Bin renames the ripped bins, and its cue file lists them by their new names.
    <Fact>
    Public Sub CDGToBinRenamesTheRippedBinsFromTheService()
        ' The expected bin name is the catalogue's SC8101-05 entry, so the stored disc number and
        ' the 05 of Track05 together form the lookup.
        Store(Sub(o)
                  o.LastDiscNumber = "SC8101"
                  o.LastOutputFolder = Path.Combine(Dir, "out")
              End Sub)
        Run(ToolzActions.defAction.CDG_To_Bin, True, "Track05.cda")
        Dim disc As String = Path.Combine(Dir, "out", "SC8101")
        ' Ordinal ordering keeps the expected order independent of culture.
        Assert.Equal({"SC01-05 AC-DC - Back In Black.bin", "SC8101.cue", "SC8101.txt"}, Directory.GetFiles(disc).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        ' The cue file holds the bin's full path in upper case and in quotes.
        Assert.Contains("""" & Path.Combine(disc, "SC01-05 AC-DC - Back In Black.bin").ToUpper() & """", File.ReadAllText(Path.Combine(disc, "SC8101.cue")))
    End Sub

End Class
