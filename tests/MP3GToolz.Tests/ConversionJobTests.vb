Imports System.IO
Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib.Zip
Imports MP3GToolz4.Utilities
Imports MP3GToolz4.Utilities.ConfigOptions
Imports Xunit

' The conversions and file jobs of the main list, through ToolzActions.ProcessAction with a status
' handler shaped like the form's, on a generated tone (lame/oggenc) and a .cdg of known bytes.
Public Class ConversionJobTests
    Inherits SettingsStoreTest

    ''' <summary>
    ''' Every operation text in arrival order, including reports with a negative percent.
    ''' </summary>
    Private ReadOnly Reports As New List(Of String)
    ''' <summary>
    ''' Decides, from the file percent and operation text of one report, whether to ask for a
    ''' cancel; by default it never does.
    ''' </summary>
    Private CancelWhen As Func(Of Integer, String, Boolean) = Function(p, op) False
    ''' <summary>
    ''' Latches: once set it stays set until Go clears it, so the cancel is handed back on every
    ''' later report too.
    ''' </summary>
    Private Cancelled As Boolean

    Public Sub New()
        ' Bins keep the names the tests expect, because RenameBins is off and nothing renames
        ' them.
        Store(Sub(o) o.RenameBins = False)
    End Sub

    ' As the form's: progress must suit its 0..100 bars, and a cancel, once asked, is handed back on every report.
    Private Sub Status(ByVal filePercent As Integer, ByVal totalPercent As Integer, ByVal operation As String, ByVal elapsedTime As String, ByRef cancelFlag As Boolean)
        Reports.Add(operation)
        ' A negative file percent is not a progress step; it skips the range checks and leaves
        ' cancelFlag as the caller passed it.
        If filePercent < 0 Then Return
        ' The operation text is the failure message, so a bad percent names the step that sent it.
        Assert.True(filePercent <= 100 And totalPercent >= 0 And totalPercent <= 100, operation)
        Cancelled = Cancelled Or CancelWhen(filePercent, operation)
        cancelFlag = Cancelled
    End Sub

    Private Sub Go(ByVal action As ToolzActions.defAction, ByVal folder As String)
        ' Cleared per job so a cancel from an earlier Go in the same test can't reach this one.
        Cancelled = False
        Call New ToolzActions(AddressOf Status).ProcessAction(action, folder)
    End Sub

    ' 2.01 s of tone: its PCM (output "-f s16le -") or a file; the last 2352-byte block is short.
    Private Shared Function Sine(ByVal output As String) As Byte()
        ' 2.01 s at 44100 Hz stereo 16-bit is 88641 frames, or 354564 bytes. That is 150 full
        ' 2352-byte blocks plus 1764 bytes. -nostdin keeps ffmpeg off the test's standard input.
        Return Run("ffmpeg", "-nostdin -v error -y -f lavfi -i sine=frequency=440:duration=2.01 -ac 2 -ar 44100 " & output)
    End Function

    ' The tone encoded by lame or oggenc; returns its PCM as ffmpeg decodes it.
    Private Shared Function Tone(ByVal file As String) As Byte()
        Sine("""" & file & ".wav""")
        ' The wav is encoded to mp3 or ogg by extension. The PCM returned is decoded from that
        ' file, because the encoders change the samples, so a bin built from the raw tone wouldn't
        ' match.
        If file.EndsWith(".mp3") Then Run("lame", "--quiet """ & file & ".wav"" """ & file & """") Else Run("oggenc", "-Q -o """ & file & """ """ & file & ".wav""")
        IO.File.Delete(file & ".wav")
        Return Run("ffmpeg", "-nostdin -v error -i """ & file & """ -f s16le -ac 2 -ar 44100 -")
    End Function

    Private Shared Function Cdg(ByVal file As String, ByVal blocks As Integer) As Byte()
        ' Byte i is (7i + i\96) mod 256, so every 96-byte block differs from the rest. For
        ' example, i = 96 gives 673 mod 256 = 161, not the 160 of 7*96 alone. A shifted or
        ' repeated block would therefore fail the compare.
        Dim b As Byte() = Enumerable.Range(0, 96 * blocks).Select(Function(i) CByte((i * 7 + i \ 96) Mod 256)).ToArray()
        If file IsNot Nothing Then IO.File.WriteAllBytes(file, b)
        Return b
    End Function

    ' What a bin must hold: per 2448-byte block the next 2352 PCM bytes (silence after the end) and the next 96 cdg bytes.
    Private Shared Function Interleave(ByVal pcm As Byte(), ByVal g As Byte()) As Byte()
        ' The smaller of the whole cdg blocks and the PCM blocks rounded up. With 160 cdg blocks
        ' and the 151 audio blocks of the tone, n = 151 and the last 9 cdg blocks are dropped.
        Dim n As Integer = Math.Min(g.Length \ 96, (pcm.Length + 2351) \ 2352)
        Dim bin(n * 2448 - 1) As Byte
        For k As Integer = 0 To n - 1
            ' The last block gets only what PCM is left (1764 bytes for the tone), and its
            ' remaining audio bytes stay zero.
            Array.Copy(pcm, k * 2352, bin, k * 2448, Math.Min(2352, pcm.Length - k * 2352))
            Array.Copy(g, k * 96, bin, k * 2448 + 2352, 96)
        Next
        Return bin
    End Function

    Private Function Folder(ByVal name As String) As String
        ' CreateDirectory also returns a folder that already exists, so a repeated name reuses it.
        Return Directory.CreateDirectory(Path.Combine(Dir, name)).FullName
    End Function

    Private Shared Sub AssertFiles(ByVal folder As String, ByVal ParamArray names As String())
        ' Both sides are sorted ordinally, so the test checks the exact set of names: any leftover
        ' source or extra output fails it.
        Assert.Equal(names.OrderBy(Function(n) n, StringComparer.Ordinal), Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub AudioGToBinInterleavesTheDecodedAudioWithTheCdgWritesCueAndTextAndDeletesTheSources()
        Dim songs As String = Folder("songs")
        ' Expected bytes are taken before the run, since the job deletes one.mp3 and one.cdg.
        Dim expected As Byte() = Interleave(Tone(Path.Combine(songs, "one.mp3")), Cdg(Path.Combine(songs, "one.cdg"), 160))
        ' A cdg with no audio of the same name must stay as it is and make no bin.
        Cdg(Path.Combine(songs, "lone.cdg"), 10) ' no audio beside it
        Go(ToolzActions.defAction.AudioG_To_Bin, songs)
        Assert.Equal(expected, File.ReadAllBytes(Path.Combine(songs, "one.bin")))
        AssertFiles(songs, "lone.cdg", "one.bin", "songs.cue", "songs.txt")
        ' The cue names the bin by its upper-cased full path and starts the first block as "TRACK
        ' 01 CDG".
        Assert.Contains("FILE """ & Path.Combine(songs, "one.bin").ToUpper() & """ BINARY" & vbCrLf & "  TRACK 01 CDG", File.ReadAllText(Path.Combine(songs, "songs.cue")))
        ' The listing line is the base name with its first letter raised, "one" to "One".
        Assert.Contains(vbCrLf & "01. One" & vbCrLf, File.ReadAllText(Path.Combine(songs, "songs.txt")))
    End Sub

    <Fact>
    Public Sub ZipToBinUnzipsAndBuildsTheBin()
        Dim src As String = Folder("src"), songs As String = Folder("songs")
        ' The zip holds an .ogg and an upper-case .CDG. The bin is named after the zip, not after
        ' Track01, and the zip is gone afterwards.
        Dim expected As Byte() = Interleave(Tone(Path.Combine(src, "Track01.ogg")), Cdg(Path.Combine(src, "Track01.CDG"), 160))
        Call New FastZip().CreateZip(Path.Combine(songs, "My Song.zip"), src, False, "")
        Go(ToolzActions.defAction.Zip_To_Bin, songs)
        Assert.Equal(expected, File.ReadAllBytes(Path.Combine(songs, "My Song.bin")))
        AssertFiles(songs, "My Song.bin", "songs.cue", "songs.txt")
    End Sub

    <Fact>
    Public Sub BinToAudioGSplitsTheCdgAndEncodesTheAudioAsTheOptionsChoose()
        Dim g As Byte() = Cdg(Nothing, 160), bin As Byte() = Interleave(Sine("-f s16le -"), g)
        ' 151 blocks, so the split cdg must be 151*96 bytes, the first part of g.
        Dim n As Integer = bin.Length \ 2448
        For Each c In {Tuple.Create(ToolzOptions.defEncoder.MP3, 192, "mp3"), Tuple.Create(ToolzOptions.defEncoder.OGG, 96, "ogg")}
            Store(Sub(o)
                      o.AudioEncoder = c.Item1
                      o.AudioBitrate = c.Item2
                  End Sub)
            Dim songs As String = Folder(c.Item3)
            File.WriteAllBytes(Path.Combine(songs, "song.bin"), bin)
            Go(ToolzActions.defAction.Bin_To_AudioG, songs)
            ' The bin is removed and the listing is named after the folder, so "mp3.txt" or
            ' "ogg.txt".
            AssertFiles(songs, "song.cdg", "song." & c.Item3, c.Item3 & ".txt")
            Assert.Equal(g.Take(n * 96), File.ReadAllBytes(Path.Combine(songs, "song.cdg")))
            Using f As TagLib.File = TagLib.File.Create(Path.Combine(songs, "song." & c.Item3))
                Assert.Equal(c.Item2, f.Properties.AudioBitrate)
                ' 75 blocks a second, so 151/75 ≈ 2.013 s, with 0.1 s allowed either way for
                ' encoder padding.
                Assert.InRange(f.Properties.Duration.TotalSeconds, n / 75 - 0.1, n / 75 + 0.1)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub BinToZipZipsTheCdgAndTheEncodedAudio()
        Dim songs As String = Folder("songs"), g As Byte() = Cdg(Nothing, 160)
        Dim bin As Byte() = Interleave(Sine("-f s16le -"), g)
        File.WriteAllBytes(Path.Combine(songs, "song.bin"), bin)
        Go(ToolzActions.defAction.Bin_To_Zip, songs)
        ' Only the zip and the listing stay: the bin and the loose cdg and mp3 are gone.
        AssertFiles(songs, "song.zip", "songs.txt")
        Using zip As New ZipFile(Path.Combine(songs, "song.zip"))
            ' Entry names carry no folder part.
            Assert.Equal({"song.cdg", "song.mp3"}, zip.Cast(Of ZipEntry).Select(Function(e) e.Name).OrderBy(Function(e) e))
            Dim ms As New MemoryStream
            zip.GetInputStream(zip.GetEntry("song.cdg")).CopyTo(ms)
            Assert.Equal(g.Take((bin.Length \ 2448) * 96), ms.ToArray())
        End Using
        Assert.Contains(vbCrLf & "01. Song" & vbCrLf, File.ReadAllText(Path.Combine(songs, "songs.txt")))
    End Sub

    <Fact>
    Public Sub CreateCueTextFileWritesACueAndATextFileForEachFolder()
        ' inner is a subfolder; the job walks into it and writes a cue and text file there named
        ' after that folder.
        Dim songs As String = Folder("songs"), inner As String = Folder(Path.Combine("songs", "inner"))
        For Each f As String In {Path.Combine(songs, "a.bin"), Path.Combine(songs, "b.bin"), Path.Combine(inner, "c.bin")}
            File.WriteAllBytes(f, New Byte(2447) {})
        Next
        ' Under Turkish casing the paths still upper-case letter for letter ("inner" to "INNER").
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("tr-TR")
        Try
            Go(ToolzActions.defAction.Create_Cue_And_Text_Files, songs)
        Finally
            ' Put back in Finally so a failing job doesn't leave Turkish casing on the thread for
            ' later tests.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim cue As String = File.ReadAllText(Path.Combine(songs, "songs.cue")), txt As String = File.ReadAllText(Path.Combine(songs, "songs.txt"))
        Assert.Contains("""" & Path.Combine(songs, "A.BIN").ToUpperInvariant() & """", cue)
        ' Two bins in the folder give a second track block.
        Assert.Contains("  TRACK 02 CDG", cue)
        Assert.Contains(". B" & vbCrLf, txt)
        ' The subfolder's bin stays out of the parent's cue.
        Assert.DoesNotContain("C.BIN", cue)
        Assert.Contains("""" & Path.Combine(inner, "c.bin").ToUpperInvariant() & """", File.ReadAllText(Path.Combine(inner, "inner.cue")))
        Assert.Contains("01. C", File.ReadAllText(Path.Combine(inner, "inner.txt")))
    End Sub

    <Fact>
    Public Sub CleanupTheFilenamesRenamesEachFile()
        Dim songs As String = Folder("songs")
        File.WriteAllText(Path.Combine(songs, "abba_waterloo.mp3"), "m")
        File.WriteAllText(Path.Combine(songs, "abba_waterloo.cdg"), "g")
        File.WriteAllText(Path.Combine(songs, "waterloo.mp3"), "w")
        Go(ToolzActions.defAction.Cleanup_Filenames, songs)
        ' abba_waterloo becomes "ABBA Waterloo" for both extensions, and waterloo becomes
        ' "Waterloo".
        AssertFiles(songs, "ABBA Waterloo.cdg", "ABBA Waterloo.mp3", "Waterloo.mp3")
        ' The content shows the file was renamed, not made anew.
        Assert.Equal("m", File.ReadAllText(Path.Combine(songs, "ABBA Waterloo.mp3")))
        ' Each rename is reported as "Renamed To: " plus the new name.
        Assert.Contains("Renamed To: ABBA Waterloo.cdg", Reports)
    End Sub

    ' A cancel during the second file: the first is done, the second's part-made output goes and its
    ' sources stay, so the job can be run again; no cue or text file.
    <Fact>
    Public Sub ACancelReachesTheConversionAndKeepsTheSources()
        Dim songs As String = Folder("songs")
        For Each s As String In {"a", "b"}
            Tone(Path.Combine(songs, s & ".mp3"))
            Cdg(Path.Combine(songs, s & ".cdg"), 160)
        Next
        ' The cancel is asked at b's first conversion report, after a.bin is finished.
        CancelWhen = Function(p, op) op = "Converting: b.cdg"
        Go(ToolzActions.defAction.AudioG_To_Bin, songs)
        ' a's sources are gone behind a.bin, b's mp3 and cdg stay, and no b.bin, cue or text file
        ' is left.
        AssertFiles(songs, "a.bin", "b.cdg", "b.mp3")

        Dim bin As Byte() = Interleave(Sine("-f s16le -"), Cdg(Nothing, 160))
        ' Bin_To_AudioG reports "Converting" while it splits and "Encoding" after. Cancelled while
        ' converting b, only b.bin is left for b. Cancelled while encoding, b.cdg and b.wav stay
        ' and b.bin is gone.
        For Each c In {Tuple.Create("Converting", {"a.cdg", "a.mp3", "b.bin"}), Tuple.Create("Encoding", {"a.cdg", "a.mp3", "b.cdg", "b.wav"})}
            Dim bins As String = Folder(c.Item1)
            File.WriteAllBytes(Path.Combine(bins, "a.bin"), bin)
            File.WriteAllBytes(Path.Combine(bins, "b.bin"), bin)
            CancelWhen = Function(p, op) op = c.Item1 & ": b.bin"
            Go(ToolzActions.defAction.Bin_To_AudioG, bins)
            AssertFiles(bins, c.Item2)
        Next

        ' The split alone, cancelled at its first block: its wav holds the header and that block's audio only.
        Dim one As String = Path.Combine(Folder("split"), "c.bin")
        File.WriteAllBytes(one, bin)
        ' The handler asks for a cancel on its very first report.
        Dim split As New BinToWav(Sub(p As Integer, ByRef c As Boolean) c = True)
        split.BinFilename = one
        split.DoAction()
        ' A 44-byte WAV header plus one 2352-byte block is 2396 bytes: one block is written before
        ' the cancel is seen.
        Assert.Equal(44 + 2352, New FileInfo(Path.ChangeExtension(one, ".wav")).Length)
    End Sub

    ' The encoder alone: an upper-case .WAV is encoded beside it under its own name, and a WAV it has no
    ' encoder for (WMA) stays, as nothing else holds its audio.
    <Fact>
    Public Sub WavToAudioGEncodesBesideTheWavAndKeepsAWavItDidNotEncode()
        ' For MP3 the wav gives way to SONG.mp3, which keeps the base name but takes a lower-case
        ' extension. For WMA only SONG.WAV remains in the folder.
        For Each c In {Tuple.Create(WavToAudioG.EncodeType.MP3, "SONG.mp3"), Tuple.Create(WavToAudioG.EncodeType.WMA, "SONG.WAV")}
            Dim wav As String = Path.Combine(Folder(c.Item1.ToString()), "SONG.WAV")
            Sine("""" & wav & """")
            ' A handler that never cancels.
            Dim wo As New WavToAudioG(Sub(p As Integer, ByRef cancel As Boolean) Return)
            wo.Encoder = c.Item1
            wo.WavFilename = wav
            wo.DoAction(IntPtr.Zero)
            AssertFiles(Path.GetDirectoryName(wav), c.Item2)
        Next
    End Sub

    ' The lists offer Cleanup for a zip and a folder, and Start runs the chosen job to "Operation Complete".
    <Fact>
    Public Sub TheFormOffersCleanupAndStartsCleanupAndCreateCueTextFile()
        Dim songs As String = Folder("songs")
        File.WriteAllBytes(Path.Combine(songs, "a.bin"), New Byte(2447) {})
        File.WriteAllText(Path.Combine(songs, "abba_waterloo.zip"), "z")
        For Each c In {Tuple.Create(Path.Combine(songs, "abba_waterloo.zip"), "Cleanup the Filename", "ABBA Waterloo.zip"),
                       Tuple.Create(songs, "Create Cue/Text File", "songs.cue")}
            Using f As Global.MP3GToolz.MP3GToolz = ProgramStartTests.Open(c.Item1)
                Dim list As ListBox = Find(Of ListBox)(f, "ListBox1")
                ' A folder is offered the plural "Cleanup the Filenames" and a single zip the
                ' singular form.
                Assert.Contains(If(c.Item1 = songs, "Cleanup the Filenames", "Cleanup the Filename"), list.Items.Cast(Of String))
                list.SelectedItem = c.Item2
                Find(Of Button)(f, "bStart").PerformClick()
                ' The zip run renames it to "ABBA Waterloo.zip"; the folder run writes songs.cue.
                Assert.True(File.Exists(Path.Combine(songs, c.Item3)), c.Item3)
                Dim log As ListView = Find(Of ListView)(f, "ListView1")
                ' The last log row's third column shows the job finished.
                Assert.Equal("Operation Complete", log.Items(log.Items.Count - 1).SubItems(2).Text)
            End Using
        Next
    End Sub

End Class
