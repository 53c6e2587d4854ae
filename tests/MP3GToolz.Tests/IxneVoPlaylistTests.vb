Imports System.Drawing
Imports System.IO
Imports Xunit
Imports ZenviMex.IxneVo

Public Class IxneVoPlaylistTests

    ''' <summary>
    ''' No-op progress callback with the signature MediaRenderer takes; the test only reads the cue
    ''' points afterwards.
    ''' </summary>
    Private Shared Sub Progress(ByVal percentDone As Integer, ByVal bytesDone As Single, ByVal bytesTotal As Single, ByVal elapsedTime As Single)
    End Sub

    <Fact>
    Public Sub CuePointsAreFoundAndStoredOnThePlayerAndTheUnplayedItems()
        Using t As New IxneVoTempDir
            ' The asserts below treat this file as 5 s long with sound from 1 s to 3.5 s: the
            ' renderer reports both edges from the start, while the player reports CueOut as the
            ' time left, 5 − 3.5 = 1.5 s.
            Dim wav As String = t.Audio("cue.wav", 5, 1, 3.5)
            FilePlayerFactory.InitBass()
            Dim r As New MediaRenderer(AddressOf Progress)
            ' Set before RenderCuePoints so the measurement runs with this threshold.
            r.Threshold = -40
            r.RenderCuePoints(wav)
            Assert.InRange(r.CueIn, 0.95F, 1.05F)
            Assert.InRange(r.CueOut, 3.45F, 3.55F)

            Dim p As iFilePlayer = FilePlayerFactory.OpenFile(wav)
            p.Load()
            p.Cue()
            Assert.InRange(p.CueIn, 0.95F, 1.05F)
            Assert.InRange(p.CueOut, 1.45F, 1.55F) ' seconds before the end
            p.Close()

            Dim pl As New Playlist
            ' This item is marked Played and keeps CueIn at 0, so the first assert after Start
            ' shows that the detector passes played items over even though both items share one
            ' file.
            pl.Add(New Playlist.PlaylistItem With {.FileName = wav, .Duration = 5, .CueOut = 1, .Played = True})
            pl.Add(New Playlist.PlaylistItem With {.FileName = wav, .Duration = 5, .CueOut = 1})
            Dim d As New DetectCuePoints
            d.Playlist = pl
            ' The asserts follow Start with no wait, so DetectCuePoints is expected to finish
            ' measuring before Start returns.
            d.Start()
            Assert.Equal(0.0F, pl(0).CueIn)
            Assert.InRange(pl(1).CueIn, 0.95F, 1.05F)
            Assert.InRange(pl(1).CueOut, 1.45F, 1.55F)

            ' Cleared so the next assert can pass only if the threaded detector measured the item
            ' again.
            pl(1).CueIn = 0
            Dim dt As New DetectCuePointsThread
            dt.Playlist = pl
            dt.Start()
            dt.Stop() ' waits for the file being measured
            Assert.InRange(pl(1).CueIn, 0.95F, 1.05F)
        End Using
    End Sub

    <Fact>
    Public Sub PlaylistPlayerStartsTheSecondItemAtTheFirstOnesCueOut()
        Using t As New IxneVoTempDir, pb As New Windows.Forms.PictureBox
            Dim events As New Concurrent.ConcurrentQueue(Of String)
            ' Each event is recorded as the state name plus the item index, e.g. "CueEvent0";
            ' index -1 comes before the first item is cued, as the expected list shows.
            Dim pp As New PlaylistPlayer(Sub(pst, pli, cur, idx) events.Enqueue(pst.ToString() & idx), True, IntPtr.Zero)
            pp.VideoOutput = pb
            Dim pl As New Playlist
            For i As Integer = 0 To 1
                ' Each item is 3 s long with CueOut 1, so the second item is due 3 − 1 = 2 s into
                ' the first.
                pl.Add(New Playlist.PlaylistItem With {.FileName = t.Audio("s" & i & ".wav", 3, 0, 3), .Duration = 3, .CueOut = 1})
            Next
            pp.Playlists.Add(pl)
            pp.Play()
            Assert.Equal(pl(0).FileName, pp.Filename)
            Assert.Equal(iFilePlayer.FilePlayState.Running, pp.StreamState)
            ' Polls for up to 8 s until the eight events of both items arrive; the queue is
            ' concurrent because events are enqueued from the player's threads.
            Dim until As Date = Now.AddSeconds(8)
            While events.Count < 8 AndAlso Now < until
                Threading.Thread.Sleep(100)
            End While
            Assert.Equal({"BeforeCueEvent-1", "CueEvent0", "PlayEvent0", "AfterPlayEvent0", _
                          "BeforeCueEvent-1", "CueEvent1", "PlayEvent1", "AfterPlayEvent1"}, events.Take(8))
            Assert.Equal(pl(1).FileName, pp.Filename)
            ' Each item is flagged Played once it has started.
            Assert.True(pl(0).Played AndAlso pl(1).Played)
            pp.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub PlaylistPlayerWithoutVideoHoldsItsTimersWhilePausedAndNextPlaysTheCuedItem()
        Using t As New IxneVoTempDir
            Dim events As New Concurrent.ConcurrentQueue(Of String)
            Dim pp As New PlaylistPlayer(Sub(pst, pli, cur, idx) events.Enqueue(pst.ToString() & idx), True, IntPtr.Zero)
            Dim pl As New Playlist
            For i As Integer = 0 To 2
                pl.Add(New Playlist.PlaylistItem With {.FileName = t.Audio("s" & i & ".wav", 8, 0, 8), .Duration = 8, .CueOut = 1})
            Next
            pp.Playlists.Add(pl)
            ' Play runs on a pool thread, so a Play that blocks fails the test after 5 s instead
            ' of hanging it.
            Assert.True(Threading.Tasks.Task.Run(AddressOf pp.Play).Wait(5000)) ' audio only: the cue waits on no message box
            ' Pausing right after the start makes the next sleep span the moment the cue was due.
            pp.Pause()
            Threading.Thread.Sleep(2500) ' the cue was due 2 s after the start
            ' Exactly five events, with no cue events for item 1, show that the paused player held
            ' its timers.
            Assert.Equal({"BeforeCueEvent-1", "CueEvent0", "PlayEvent0", "AfterPlayEvent0", "PauseEvent0"}, events)
            pp.Play()
            Dim until As Date = Now.AddSeconds(4)
            ' After resuming, waits up to 4 s for item 1 to be cued before Next is called.
            While Not events.Contains("CueEvent1") AndAlso Now < until
                Threading.Thread.Sleep(100)
            End While
            pp.Next()
            Assert.Equal(pl(1).FileName, pp.Filename)
            pp.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub LogWriteAppendsTheFormattedLineToTheLogFile()
        ' The log is expected in a "log" folder beside the assembly that holds Log.
        Dim file As String = Path.Combine(Path.GetDirectoryName(GetType(Log).Assembly.Location), "log", "IxneVo.log")
        Log.Write("cue {0} at {1}", "song.mp3", 12)
        ' Only the tail is compared because the line starts with a prefix; {0} and {1} are filled
        ' from the arguments, as with String.Format.
        Assert.EndsWith(" cue song.mp3 at 12", IO.File.ReadAllLines(file).Last())
        ' Deleted so that lines from repeated runs do not build up in the file.
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ResolveFilenameKeepsAnExistingPathAndGivesEmptyForNone()
        Using t As New IxneVoTempDir
            ' A real file is needed because an existing path comes back unchanged.
            Dim f As String = t.Cdg("x.cdg", 1)
            Assert.Equal(f, FilePlayerFactory.ResolveFilename(f))
            Assert.Equal("", FilePlayerFactory.ResolveFilename(f & ".none"))
            ' a name without a root is tried whole on each drive; a short one gives "" too
            Assert.Equal(f, FilePlayerFactory.ResolveFilename(f.Substring(Path.GetPathRoot(f).Length)))
            Assert.Equal("", FilePlayerFactory.ResolveFilename("ab"))
        End Using
    End Sub

    <Fact>
    Public Sub BitmapResizeKeepsTheAspectRatio()
        Dim src As New Bitmap(80, 40)
        Using g As Graphics = Graphics.FromImage(src)
            g.Clear(Color.Red)
        End Using
        ' 80×40 fitted into 40×40 scales by min(40/80, 40/40) = 0.5, giving 40×20.
        Dim wide As Bitmap = BitmapResize.Resize(src, 40, 40, False, True)
        Assert.Equal(New Size(40, 20), wide.Size)
        ' min(60/80, 20/40) = 0.5 gives 40×20 again, even with the third flag set.
        Dim tall As Bitmap = BitmapResize.Resize(src, 60, 20, True, True)
        Assert.Equal(New Size(40, 20), tall.Size)
        ' The centre pixel is still red, so the content is scaled and not left blank.
        Assert.Equal(Color.Red.ToArgb(), tall.GetPixel(20, 10).ToArgb())
    End Sub

End Class
