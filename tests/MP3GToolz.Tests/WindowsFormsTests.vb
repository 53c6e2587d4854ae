Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports ZenviMex.AppBlocks.WindowsForms

Public Class WindowsFormsTests

    <Fact>
    Public Sub GetPathAndFixPathEndInOneSeparator()
        Dim f As New ZenviMex.AppBlocks.WindowsForms.File
        ' Both separator styles keep their trailing separator on any platform. FixPath leaves such
        ' a path alone and appends Path.DirectorySeparatorChar to one without it.
        Assert.Equal("C:\k\", f.GetPath("C:\k\MP3GToolz.exe"))
        Assert.Equal("/k/", f.GetPath("/k/MP3GToolz.exe"))
        Assert.Equal("C:\k\", f.FixPath(f.GetPath("C:\k\MP3GToolz.exe")))
        Assert.Equal("/k/1" & Path.DirectorySeparatorChar, f.FixPath("/k/1"))
    End Sub

    <Fact>
    Public Sub SearchMatchesExtensionsAnyCaseFolderByFolderAndStartsEmptyEachTime()
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(root, "sub"))
        For Each n As String In {"b.CDG", "a.cdg", "c.mp3", Path.Combine("sub", "d.Cdg"), "z.zip"}
            IO.File.WriteAllText(Path.Combine(root, n), "x")
        Next
        Dim completes As New List(Of Integer)
        ' completes gets the count of each finished search. The final {2, 3, 1, 0} shows one
        ' completion per Search and that results don't carry over between searches.
        Dim search As New FileSearch(Sub(folder, count, isComplete)
                                         If isComplete Then completes.Add(count)
                                     End Sub)
        Try
            search.FileSpec = "*.cdg"
            search.InitialFolder = root
            search.Search()
            ' Matching ignores case, and results come back in name order, not in creation order.
            Assert.Equal({"a.cdg", "b.CDG"}, search.SearchResults.Select(Function(r) r.Name))

            search.RecurseFolders = True
            search.Search()
            Assert.Equal({"a.cdg", "b.CDG", "d.Cdg"}, search.SearchResults.Select(Function(r) r.Name))
            Assert.Equal(Path.Combine(root, "sub"), search.SearchResults(2).DirectoryName)

            search.FileSpec = "*.zip"
            ' A file as InitialFolder gives that file alone. The *.cdg search after it gives 0.
            search.InitialFolder = Path.Combine(root, "z.zip")
            search.Search()
            Assert.Equal(Path.Combine(root, "z.zip"), search.SearchResults.Single().FullName)
            search.FileSpec = "*.cdg"
            search.Search()
            Assert.Equal({2, 3, 1, 0}, completes)
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub AboutBoxShowsNameVersionAndCopyrightAndCloses()
        Dim owner As New Form
        owner.Show()
        Dim texts As New List(Of String)
        ' The UI-thread timer answers the modal About box: it finds the form owned by owner,
        ' records its control texts and clicks its AcceptButton.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Owner Is owner Then
                                       t.Stop()
                                       For Each c As Control In f.Controls
                                           texts.Add(c.Text)
                                       Next
                                       CType(f.AcceptButton, Button).PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Dim about As New AboutDialog
        ' AboutBox blocks until the dialog closes, so the timer had to start first.
        about.AboutBox(owner, GetType(WindowsFormsTests).Assembly.Location, "Toolz", True)
        owner.Close()
        Assert.Equal({"MP3GToolz Tests", "Version 1.2.3.4", "Copyright test", "OK"}, texts)
    End Sub

End Class
