Imports System.Diagnostics
Imports System.IO
Imports Xunit
Imports ZenviMex.IxneVo

Public Class TagReaderTests
    Implements IDisposable

    ''' <summary>
    ''' xunit makes a new instance for each test, so each test gets its own folder.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Function Make(name As String, exe As String, args As String) As String
        Dim wav As String = Path.Combine(dir, "t.wav"), target As String = Path.Combine(dir, name)
        ' The 3-second wav is made once per test and reused; its length is the Duration that
        ' AssertFields expects.
        If Not File.Exists(wav) Then Run("ffmpeg", "-v quiet -f lavfi -i sine=frequency=440:duration=3 -ac 2 """ & wav & """")
        ' {0} is the quoted wav and {1} the quoted target, so one format string serves both lame
        ' (input, then output) and oggenc (-o output before input).
        Run(exe, String.Format(args, """" & wav & """", """" & target & """"))
        Return target
    End Function

    Private Shared Sub AssertFields(t As MusicTag)
        Assert.Equal({"Song", "Singer", "Record", "Pop", "Nice"}, {t.Title, t.Artist, t.Album, t.Genre, t.Comment})
        Assert.Equal({3, 7, 2004}, {t.Duration, t.Track, t.Year})
    End Sub

    <Fact>
    Public Sub ReadTagGivesMp3FieldsAndNothingWithoutTag()
        AssertFields(TagFactory.ReadTag(Make("tagged.mp3", "lame", "--quiet --tt Song --ta Singer --tl Record --tg Pop --tn 7 --ty 2004 --tc Nice {0} {1}")))
        ' With no tag options lame writes no tag, and ReadTag gives Nothing.
        Assert.Null(TagFactory.ReadTag(Make("bare.mp3", "lame", "--quiet {0} {1}")))
    End Sub

    <Fact>
    Public Sub ReadTagGivesOggFieldsThroughBothReadersAndNothingForOtherExtension()
        Dim ogg As String = Make("t.ogg", "oggenc", "-Q -t Song -a Singer -l Record -G Pop -N 7 -d 2004 -c comment=Nice -o {1} {0}")
        AssertFields(TagFactory.ReadTag(ogg))
        Dim bass As New BassOgg()
        Assert.True(bass.ReadTag(ogg))
        AssertFields(bass.Tag)
        ' The copy keeps its Ogg content but has a .wma name, so the Nothing result shows that the
        ' file name, not the content, decides the reader.
        File.Copy(ogg, Path.Combine(dir, "t.wma"))
        Assert.Null(TagFactory.ReadTag(Path.Combine(dir, "t.wma")))
    End Sub

    <Fact>
    Public Sub GenresListOffersGenresExclusively()
        Dim genres As New GenresList()
        Assert.True(genres.GetStandardValuesExclusive(Nothing))
        Assert.Contains("Pop", genres.GetStandardValues(Nothing).Cast(Of String)())
        ' Position 13 of the genre array is "Pop".
        Assert.Equal("Pop", genres.GetGenreArray()(13))
    End Sub
End Class
