Imports Xunit
Imports ZenviMex.AppBlocks.Security

Public Class VersionResourceTests

    <Fact>
    Public Sub RefreshReadsTitleVersionAndCopyrightAndKeepsThemForAMissingFile()
        Dim version As New VersionResource()
        ' The test assembly's own resource, whose values the test project sets.
        version.AssemblyName = GetType(VersionResourceTests).Assembly.Location
        version.Refresh()
        Assert.Equal("MP3GToolz Tests", version.ProductName)
        Assert.Equal("1.2.3.4", version.ProductVersion)
        Assert.Equal("Copyright test", version.Copyright)

        ' For a file that doesn't exist, Refresh neither throws nor clears the values it read
        ' before.
        version.AssemblyName = version.AssemblyName & ".missing"
        version.Refresh()
        Assert.Equal("MP3GToolz Tests", version.ProductName)
        Assert.Equal("1.2.3.4", version.ProductVersion)
        Assert.Equal("Copyright test", version.Copyright)
    End Sub

End Class
