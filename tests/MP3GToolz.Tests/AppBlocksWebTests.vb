Imports System.DirectoryServices
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports Xunit
Imports ZenviMex.AppBlocks.Web

' An HttpContext puts System.Web's configuration system in the process's, under the tests reading settings.
<Collection("Settings store")>
Public Class AppBlocksWebTests

    ''' <summary>
    ''' Installs a fresh HttpContext on the current thread over a SimpleWorkerRequest for
    ''' "find.aspx" and hands back its Request, so each call's query is the only one that request
    ''' sees. The response text goes to a StringWriter that is dropped.
    ''' </summary>
    Private Shared Function RequestFor(ByVal query As String) As HttpRequest
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("find.aspx", query, New StringWriter()))
        Return HttpContext.Current.Request
    End Function

    <Fact>
    Public Sub PrepareSqlWritesTheWhereClauseByPrefix()
        Dim qs As New QueryString()
        ' The values arrive URL-encoded (AC%2FDC, O%27Brien), and the SQL shows them decoded with
        ' the quote doubled. The key prefix picks the test: C_ gives "=", S_ gives LIKE 'x%', L_
        ' gives LIKE '%x%' and N_ gives an unquoted number. "page" has none of these prefixes and
        ' appears in none of the three outputs.
        Dim request As HttpRequest = RequestFor("C_Artist=AC%2FDC&S_Title=Back&L_Album=O%27Brien&N_Year=1980&page=2")
        Assert.Equal("SELECT * FROM Songs WHERE ([Artist] = 'AC/DC' AND [Title] LIKE 'Back%' AND [Album] LIKE '%O''Brien%' AND [Year] = 1980) ORDER BY Title", qs.PrepareSql(request, "Songs", "Title"))
        Assert.Equal("EXEC sp_Find @Artist = 'AC/DC', @Title = 'Back%', @Album = '%O''Brien%', @Year = 1980", qs.ReturnParameterStatement(request.QueryString, "sp_Find"))
        ' The query string is encoded again on the way out, so the slash comes back as lower-case
        ' %2f while the apostrophe stays %27. The assertion fixes that exact spelling.
        Assert.Equal("C_Artist=AC%2fDC&S_Title=Back&L_Album=O%27Brien&N_Year=1980", qs.ReturnQueryString(request.QueryString))
        ' With no prefixed keys there is no WHERE clause at all, just the bare SELECT.
        Assert.Equal("SELECT * FROM Songs", qs.ReturnWhereStatement(RequestFor("").QueryString, "Songs"))
    End Sub

    <Fact>
    Public Sub AddComboValueAddsToTheList()
        Dim list As New DropDownList()
        Dim qs As New QueryString()
        qs.AddComboValue(list, "Rock")
        ' With one argument the text also becomes the item's value; with two, the first is the
        ' shown text and the second the value.
        qs.AddComboValue(list, "Pop music", "pop")
        Assert.Equal("Rock", list.Items(0).Value)
        Assert.Equal("pop", list.Items(1).Value)
        Assert.Equal("Pop music", list.Items(1).Text)
    End Sub

    <Fact>
    Public Sub IISManagerCreatesNumberedSitesAndVirtualDirectories()
        Dim server As String = Guid.NewGuid().ToString("N")
        Dim iis As New IISManager() With {.ServerName = server, .DomainName = "example.com", .LocalPath = "d:\web"}
        ' Development mode gives the "dev_" comment, a "dev." host header, and a root folder under
        ' LocalPath named after the domain with dots turned to underscores.
        Assert.True(iis.CreateWebsite(8080, IISManager.defWebMode.Development))
        Dim site As New DirectoryEntry("IIS://" & server & "/W3SVC/1")
        Assert.Equal("dev_example_com", site.Properties("ServerComment").Value)
        Assert.Equal(":8080:dev.example.com", site.Properties("ServerBindings").Value)
        Assert.Equal("d:\web\example_com", site.Children.Find("Root", "IIsWebVirtualDir").Properties("Path").Value)

        Dim other As New IISManager() With {.ServerName = server, .DomainName = "other.org"}
        other.CreateWebsite(80, IISManager.defWebMode.Production)
        Assert.Equal(2, other.IISWebNumber)
        Assert.Equal({":80:other.org", ":80:www.other.org"}, New DirectoryEntry("IIS://" & server & "/W3SVC/2").Properties("ServerBindings").Value)

        Dim again As New IISManager() With {.ServerName = server, .DomainName = "example.com"}
        ' A domain already present is refused with a plain Exception carrying this exact message,
        ' even from a new manager.
        Assert.Equal("Domain: example.com already exists!", Assert.Throws(Of Exception)(Function() again.CreateWebsite(80, IISManager.defWebMode.Development)).Message)
        ' Each site is listed as "number - ServerComment", and the array ends with one empty
        ' string.
        Assert.Equal({"1 - dev_example_com", "2 - www_other_org", ""}, iis.ListAllSites())

        Dim dirs As New IISManager() With {.ServerName = server, .DomainName = "example.com", .LocalPath = "d:\media"}
        ' The directory is made under the root of the site whose domain matches, pointing at this
        ' manager's LocalPath, and is readable even with the second argument False.
        Assert.True(dirs.CreateVirtualDirectory("media", False, IISManager.defWebMode.Development))
        Dim media As DirectoryEntry = site.Children.Find("ROOT", "IIsWebVirtualDir").Children.Find("media", "IIsWebVirtualDir")
        Assert.Equal("d:\media", media.Properties("Path").Value)
        Assert.Equal(True, media.Properties("AccessRead").Value)
    End Sub

    <Fact>
    Public Sub IISManagerMatchesTheWholeSiteNameAndListsSitesPastAGap()
        Dim server As String = Guid.NewGuid().ToString("N")
        ' example.com.au exists first, so if example.com matched it as a prefix, the second
        ' CreateWebsite would be refused. It must succeed and take number 2.
        Call New IISManager() With {.ServerName = server, .DomainName = "example.com.au"}.CreateWebsite(80, IISManager.defWebMode.Development)
        Dim com As New IISManager() With {.ServerName = server, .DomainName = "example.com"}
        Assert.True(com.CreateWebsite(80, IISManager.defWebMode.Development))
        Assert.Equal(2, com.IISWebNumber)
        ' Site 4 is written directly, leaving number 3 unused, so ListAllSites has to carry on
        ' past the gap to reach it.
        Dim later As DirectoryEntry = New DirectoryEntry("IIS://" & server & "/W3SVC").Children.Add("4", "IISWebServer")
        later.Properties("ServerComment").Add("www_later_org")
        later.CommitChanges()
        Assert.Equal({"1 - dev_example_com_au", "2 - dev_example_com", "4 - www_later_org", ""}, com.ListAllSites())
    End Sub

End Class
