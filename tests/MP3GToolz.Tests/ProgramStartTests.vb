Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports ZenviMex.AppBlocks.Security

' The main form as the program starts it: with no path, a folder, a zip, or a path that doesn't exist.
Public Class ProgramStartTests

    ' The test host's own command line is longer than the form reads, so the path goes to
    ' ProcessCommandLine as the form's Load hands it a command-line target.
    Friend Shared Function Open(ByVal target As String) As Global.MP3GToolz.MP3GToolz
        Dim f As New Global.MP3GToolz.MP3GToolz
        If target IsNot Nothing Then GetType(Global.MP3GToolz.MP3GToolz).GetMethod("ProcessCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {target})
        f.Show()
        Return f
    End Function

    <Fact>
    Public Sub NoPathShowsTheWelcomeAndRegistersTheExplorerVerb()
        ' The Windows shell's own key, which the program opens to add its verb.
        Registry.ClassesRoot.CreateSubKey("Folder\Shell").Close()
        Registry.ClassesRoot.DeleteSubKeyTree("Folder\Shell\MP3+G Toolz .NET 4", False)
        Registry.ClassesRoot.CreateSubKey("Folder\Shell\ZipRename").Close() ' an old entry, with the ones before it absent
        Using f As Global.MP3GToolz.MP3GToolz = Open(Nothing)
            Assert.StartsWith("Welcome to MP3+G Toolz .NET 4.", f.lDesc.Text)
            Assert.True(f.lDesc.Visible)
            Assert.False(f.bStart.Visible)
            Assert.Equal("Version " & Application.ProductVersion, f.lVersion.Text)
        End Using
        Using verb As RegistryKey = Registry.ClassesRoot.OpenSubKey("Folder\Shell\MP3+G Toolz .NET 4\command")
            Assert.EndsWith("MP3GToolz.exe"" /Folder ""%l""", CStr(verb.GetValue("")))
        End Using
        Assert.Null(Registry.ClassesRoot.OpenSubKey("Folder\Shell\ZipRename"))
        ' The program's file carries the name, version and copyright that its window, log and files show.
        Dim program As New VersionResource With {.AssemblyName = GetType(Global.MP3GToolz.MP3GToolz).Assembly.Location}
        program.Refresh()
        Assert.Equal({"MP3+G Toolz .NET 4", "4.0.0.0"}, {program.ProductName, program.ProductVersion})
        Assert.NotEmpty(program.Copyright)
    End Sub

    <Fact>
    Public Sub AFolderOrAZipListsItsActionsAndAMissingPathShowsTheWelcome()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        Dim zip As String = Path.Combine(folder, "song.zip")
        IO.File.WriteAllBytes(zip, New Byte() {})
        Try
            For Each target As String In {folder, zip}
                Using f As Global.MP3GToolz.MP3GToolz = Open(target)
                    Assert.Equal(If(target = zip, "Play Audio+G", "Convert Zip To Bin"), f.ListBox1.Items(0))
                    Assert.Equal(0, f.ListBox1.SelectedIndex)
                    Assert.True(f.bStart.Visible)
                    Assert.False(f.lDesc.Visible)
                    Assert.Equal(target, f.lPath.Text)
                End Using
            Next
            Using f As Global.MP3GToolz.MP3GToolz = Open(Path.Combine(folder, "missing"))
                Assert.Equal(0, f.ListBox1.Items.Count)
                Assert.False(f.bStart.Visible)
                Assert.True(f.lDesc.Visible)
            End Using
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
