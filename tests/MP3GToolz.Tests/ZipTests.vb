Imports System.IO
Imports Xunit
Imports ICSharpCode.SharpZipLib.Zip
Imports MP3GToolz4.Utilities

Public Class ZipTests
    Inherits SettingsStoreTest

    ''' <summary>
    ''' Empty handlers: the outcomes are checked on disk.
    ''' </summary>
    Private Sub Status(ByVal filePercent As Integer, ByVal totalPercent As Integer, ByVal operation As String, ByVal elapsedTime As String, ByRef cancelFlag As Boolean)
    End Sub

    Private Sub Progress(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
    End Sub

    Private Function Song(ByVal folder As String, ByVal name As String) As String
        Dim f As String = Path.Combine(Dir, folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        ' Every file's content holds its own name, so byte comparisons show which entry ended up
        ' where.
        IO.File.WriteAllBytes(f, Text.Encoding.ASCII.GetBytes(name & " bytes"))
        Return f
    End Function

    ''' <summary>A zip "My Song.zip" in songs\ holding Track01.CDG and Track01.MP3.</summary>
    Private Function KaraokeZip() As String
        Song("src", "Track01.CDG")
        Song("src", "Track01.MP3")
        Dim zip As String = Path.Combine(Dir, "songs", "My Song.zip")
        Directory.CreateDirectory(Path.GetDirectoryName(zip))
        Call New FastZip().CreateZip(zip, Path.Combine(Dir, "src"), False, "")
        Return zip
    End Function

    <Fact>
    Public Sub AudioGToZipHoldsTheBareNamesAndCommentAndDeletesTheSourcesOnlyWhenAsked()
        ' The Store inside the loop starts from stored values, so AutoCreateCueText stays False in
        ' both passes.
        Store(Sub(o) o.AutoCreateCueText = False)
        Dim actions As New ToolzActions(AddressOf Status)
        For Each deleteOld As Boolean In {True, False}
            Store(Sub(o) o.DeleteOldFiles = deleteOld)
            ' The sources are written anew on each pass, since the first pass deletes them.
            Dim cdg As String = Song("songs", "song.cdg"), mp3 As String = Song("songs", "song.mp3")
            actions.ProcessAction(ToolzActions.defAction.AudioG_To_Zip, Path.Combine(Dir, "songs"))
            Using zip As New ZipFile(Path.Combine(Dir, "songs", "song.zip"))
                Assert.Equal({"song.cdg", "song.mp3"}, zip.Cast(Of ZipEntry).Select(Function(e) e.Name).OrderBy(Function(n) n))
                Assert.Matches("^Created By .+ Version .+", zip.ZipFileComment)
            End Using
            ' The sources survive only when DeleteOldFiles is False.
            Assert.Equal(Not deleteOld, IO.File.Exists(cdg))
            Assert.Equal(Not deleteOld, IO.File.Exists(mp3))
        Next
    End Sub

    <Fact>
    Public Sub ZipToAudioGWritesTheEntriesUnderTheZipsNameBesideIt()
        Store(Sub(o) o.AutoCreateCueText = False)
        Dim zip As String = KaraokeZip()
        Dim actions As New ToolzActions(AddressOf Status)
        actions.ProcessAction(ToolzActions.defAction.Zip_To_AudioG, Path.Combine(Dir, "songs"))
        ' The Track01 entries are written as My Song.*, named after the zip, and the zip itself is
        ' removed.
        Assert.Equal(IO.File.ReadAllBytes(Path.Combine(Dir, "src", "Track01.CDG")), IO.File.ReadAllBytes(Path.Combine(Dir, "songs", "My Song.cdg")))
        Assert.Equal(IO.File.ReadAllBytes(Path.Combine(Dir, "src", "Track01.MP3")), IO.File.ReadAllBytes(Path.Combine(Dir, "songs", "My Song.mp3")))
        Assert.False(IO.File.Exists(zip))
    End Sub

    <Fact>
    Public Sub UnzipForPlayPutsTheFilesInTheGivenFolderAndLeavesTheZip()
        Dim zip As String = KaraokeZip()
        ' The trailing separator is needed because the expected paths are built by joining this
        ' string and the name.
        Dim play As String = Path.Combine(Dir, "play") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(play)
        Dim unzip As New ZipToAudio(AddressOf Progress)
        unzip.ZipFilename = zip
        unzip.UnzipForPlay(play)
        Assert.Equal(play & "My Song.mp3", unzip.AudioFilename)
        Assert.Equal(play & "My Song.cdg", unzip.GraphicsFilename)
        Assert.Equal(IO.File.ReadAllBytes(Path.Combine(Dir, "src", "Track01.CDG")), IO.File.ReadAllBytes(unzip.GraphicsFilename))
        ' Unlike Zip_To_AudioG, unpacking for play leaves the zip in place.
        Assert.True(IO.File.Exists(zip))
    End Sub

End Class
