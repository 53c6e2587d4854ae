Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit
Imports ZenviMex.IxneVo

''' <summary>A temp folder with generated audio (ffmpeg lavfi), removed on Dispose.</summary>
Public Class IxneVoTempDir
    Implements IDisposable
    ''' <summary>
    ''' A new name per instance, so tests never share files.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "ixnevo" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Dir)
    End Sub

    ''' <summary>Silence, a 440 Hz tone from toneFrom to toneTo seconds, silence up to seconds.</summary>
    Public Function Audio(ByVal name As String, ByVal seconds As Double, ByVal toneFrom As Double, ByVal toneTo As Double) As String
        Dim file As String = Path.Combine(Dir, name)
        ' Commas inside the filter expression are escaped with backslashes, and the invariant
        ' culture keeps decimal points out of comma form.
        Dim expr As String = String.Format(Globalization.CultureInfo.InvariantCulture, "aevalsrc=if(between(t\,{0}\,{1})\,0.5*sin(2*PI*440*t)\,0):s=44100:d={2}", toneFrom, toneTo, seconds)
        Run("ffmpeg", "-v error -y -f lavfi -i """ & expr & """ -ac 2 """ & file & """")
        Return file
    End Function

    Public Function Cdg(ByVal name As String, ByVal seconds As Integer) As String
        Dim file As String = Path.Combine(Dir, name)
        ' 7200 bytes a second, that is 75 blocks of 96 bytes, all zero.
        IO.File.WriteAllBytes(file, New Byte(7200 * seconds - 1) {})
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes the folder and everything in it.
        Directory.Delete(Dir, True)
    End Sub
End Class

Public Class IxneVoPlayerTests

    <Fact>
    Public Sub OpenFilePicksThePlayerByExtension()
        For Each ext As String In {".mp3", ".ogg", ".wav"}
            Assert.IsType(Of AudioPlayer)(FilePlayerFactory.OpenFile("a" & ext))
        Next
        For Each ext As String In {".cdg", ".bin", ".mpg"}
            Assert.IsType(Of VideoPlayer)(FilePlayerFactory.OpenFile("a" & ext))
        Next
        ' An extension with no player gives Nothing.
        Assert.Null(FilePlayerFactory.OpenFile("a.xyz"))
    End Sub

    <Fact>
    Public Sub AudioGPlaysWithItsGraphicsAsTheProgramDrivesIt()
        Using t As New IxneVoTempDir, pb As New PictureBox
            Dim mp3 As String = t.Audio("song.mp3", 4, 0, 4)
            t.Cdg("song.cdg", 4)
            FilePlayerFactory.InitBass()
            Dim p As iFilePlayer = FilePlayerFactory.OpenFile(mp3)
            p.VideoOutput = pb
            p.Load()
            p.Play()
            Assert.Equal(iFilePlayer.FilePlayState.Running, p.StreamState)
            Assert.Equal(4.0F, p.StreamLength)
            Assert.True(p.UsesDirectShow) ' the .cdg beside it is loaded and running
            ' After 1.6 s the position should be between 1 and 2 s, which leaves room for start-up
            ' delay.
            Thread.Sleep(1600)
            Assert.InRange(p.StreamPosition, 1.0F, 2.0F)
            p.Pause()
            Assert.False(p.UsesDirectShow) ' the graphics pause with the sound
            p.Play()
            Assert.True(p.UsesDirectShow) ' and run again when it resumes
            p.AudioKey = 2 ' as tbKey does
            p.StreamVolume = 40
            ' StreamVolume reads back as a Short.
            Assert.Equal(40S, p.StreamVolume)
            p.Stop()
            p.Close()
            Assert.Equal(iFilePlayer.FilePlayState.Stopped, p.StreamState)
            Assert.False(p.UsesDirectShow)
            FilePlayerFactory.TerminateBass()
        End Using
    End Sub

    ' Setting StreamID to the stream it holds replaces the effects instead of adding a second set.
    <Fact>
    Public Sub EqualizerAndCompressorSetAgainOnTheirStreamKeepOneSetOfEffects()
        Using t As New IxneVoTempDir
            FilePlayerFactory.InitBass()
            Dim p As iFilePlayer = FilePlayerFactory.OpenFile(t.Audio("song.wav", 2, 0, 2))
            p.Load()
            Dim eq As New Equalizer, comp As New CompressorLimiter
            eq.StreamID = p.StreamID
            comp.StreamID = p.StreamID
            ' The first effect handles, EQHandle(1) and CompHandle, are read by reflection before
            ' the second assignment replaces them.
            Dim eqFirst As Integer = CType(GetType(Equalizer).GetField("EQHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(eq), Integer())(1)
            Dim compFirst As Integer = CInt(GetType(CompressorLimiter).GetField("CompHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(comp))
            eq.StreamID = p.StreamID
            comp.StreamID = p.StreamID
            ' the first effects are no longer on the stream
            Assert.Equal(Un4seen.BassLib21.Bass.BassBool.FALSE, Un4seen.BassLib21.Bass.BASS_ChannelRemoveFX(p.StreamID, eqFirst))
            Assert.Equal(Un4seen.BassLib21.Bass.BassBool.FALSE, Un4seen.BassLib21.Bass.BASS_ChannelRemoveFX(p.StreamID, compFirst))
            p.Close()
            FilePlayerFactory.TerminateBass()
        End Using
    End Sub

    <Fact>
    Public Sub VideoPlayerPlaysACdgOnTheGraphClock()
        Using t As New IxneVoTempDir, pb As New PictureBox
            Dim vp As New VideoPlayer
            ' 3 s of cdg is 21600 bytes, so its length reads 3.0 s.
            vp.Filename = t.Cdg("song.cdg", 3)
            vp.VideoOutput = pb
            vp.Load()
            Assert.Equal(3.0F, vp.StreamLength)
            vp.Play()
            Assert.Equal(iFilePlayer.FilePlayState.Running, vp.StreamState)
            Thread.Sleep(300)
            Dim pos As Single = vp.StreamPosition
            ' 300 ms after Play, with slack for the graph to start.
            Assert.InRange(pos, 0.2F, 1.0F)
            vp.StreamPosition = 2
            Assert.InRange(vp.StreamPosition, 2.0F, 2.5F)
            vp.Pause()
            Assert.Equal(iFilePlayer.FilePlayState.Paused, vp.StreamState)
            ' A second Pause resumes, so Pause toggles.
            vp.Pause()
            Assert.Equal(iFilePlayer.FilePlayState.Running, vp.StreamState)
            vp.Stop()
            ' Stop goes back to Init at position 0, and Load is called again before the next Play.
            Assert.Equal(iFilePlayer.FilePlayState.Init, vp.StreamState)
            Assert.Equal(0.0F, vp.StreamPosition)
            vp.Load()
            vp.Play()
            vp.StopFade()
            ' The fade ends in Init by itself; the wait gives up after 10 s.
            Dim until As Date = Now.AddSeconds(10)
            While vp.StreamState <> iFilePlayer.FilePlayState.Init AndAlso Now < until
                Thread.Sleep(100)
            End While
            vp.Load()
            vp.Play()
            vp.StopFade() ' a second fade starts from full volume again
            Thread.Sleep(1000)
            ' Still running a second later, so this fade did not pick up at the volume the first
            ' one left.
            Assert.Equal(iFilePlayer.FilePlayState.Running, vp.StreamState)
            vp.Stop()
        End Using
    End Sub

End Class
