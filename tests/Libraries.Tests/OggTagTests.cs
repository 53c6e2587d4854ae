/*
 * Each test builds a three-second stereo Ogg Vorbis file with fixed tags, using ffmpeg and oggenc
 * from the PATH. The tests check that OggTag reads the comments and stream figures, that Save
 * rewrites an edited title while keeping the other tags and a stream ogginfo accepts, and that a
 * non-Ogg file throws. Every test works in its own random temp folder, which Dispose deletes.
 */
using System;
using System.Diagnostics;
using System.IO;
using SimpleOggTag_dotnet;
using Xunit;

public class OggTagTests : IDisposable {
    readonly string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

    public OggTagTests() { Directory.CreateDirectory(dir); }
    public void Dispose() { Directory.Delete(dir, true); }

    static int Run(string exe, string args) {
        using (var p = Process.Start(new ProcessStartInfo(exe, args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true })) {
            // Both pipes are read to the end before waiting, so a child that fills one cannot
            // block.
            p.StandardOutput.ReadToEnd(); p.StandardError.ReadToEnd(); p.WaitForExit();
            return p.ExitCode;
        }
    }

    string MakeOgg() {
        string wav = Path.Combine(dir, "t.wav"), ogg = Path.Combine(dir, "t.ogg");
        Assert.Equal(0, Run("ffmpeg", $"-v quiet -f lavfi -i sine=frequency=440:duration=3 -ac 2 \"{wav}\""));
        // --managed with -b, -m and -M all set to 64 pins the bitrate at 64 kbit/s, so Bitrate
        // should be 64000 and VBR false.
        Assert.Equal(0, Run("oggenc", $"-Q --managed -b 64 -m 64 -M 64 -t Song -a Singer -l Record -G Pop -N 7 -d 2004 -c comment=Nice -o \"{ogg}\" \"{wav}\""));
        return ogg;
    }

    [Fact]
    public void ReadsCommentsDurationAndChannels() {
        var tag = new OggTag(MakeOgg());
        Assert.True(tag.HasTag);
        Assert.Equal(new[] { "Song", "Singer", "Record", "Pop", "7", "2004", "Nice" },
            new[] { tag.Title, tag.Artist, tag.Album, tag.Genre, tag.Track, tag.Year, tag.Comment });
        Assert.Equal(3.0, tag.Duration, 1);
        Assert.Equal(2, tag.Channels);
        Assert.Equal(64000, tag.Bitrate);
        Assert.False(tag.VBR);
    }

    [Fact]
    public void SaveWritesEditedTitleAndKeepsAudio() {
        string ogg = MakeOgg();
        var tag = new OggTag(ogg);
        tag.AllTags["title"] = "Other";
        tag.Save();
        var again = new OggTag(ogg);
        Assert.Equal("Other", again.Title);
        Assert.Equal("Singer", again.Artist);
        Assert.Equal(tag.Duration, again.Duration);
        Assert.Equal(0, Run("ogginfo", $"\"{ogg}\""));
    }

    [Fact]
    public void NotOggThrowsException() {
        string f = Path.Combine(dir, "x.ogg");
        File.WriteAllText(f, "not an ogg file");
        // Assert.Throws passes only for the exact type Exception, so a subclass thrown by OggTag
        // fails this test.
        Assert.Throws<Exception>(() => new OggTag(f));
    }
}
