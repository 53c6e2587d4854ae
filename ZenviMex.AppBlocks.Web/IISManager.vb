Imports System.DirectoryServices


Public Class IISManager

#Region "Enums"

    Public Enum defWebMode
        Development
        Staging
        Production
    End Enum

#End Region

#Region "Private Variables"
    Private m_ServerName As String = "localhost"
    Private m_DomainName As String
    ''' <summary>
    ''' CreateWebsite adds the domain, with dots turned into underscores, to this root folder, while
    ''' CreateVirtualDirectory uses the folder as it is.
    ''' </summary>
    Private m_LocalPath As String = "c:\inetpub\wwwroot"
    ''' <summary>
    ''' Zero means no site number is known yet, so the create methods search for one by DomainName.
    ''' </summary>
    Private m_IISWebNumber As Integer = 0

#End Region

#Region "Properties"

    Public Property IISWebNumber() As Integer
        Get
            Return m_IISWebNumber
        End Get
        Set(ByVal Value As Integer)
            m_IISWebNumber = Value
        End Set
    End Property

    Public Property LocalPath() As String
        Get
            Return m_LocalPath
        End Get
        Set(ByVal Value As String)
            m_LocalPath = Value
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return m_DomainName
        End Get
        Set(ByVal Value As String)
            m_DomainName = Value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return m_ServerName
        End Get
        Set(ByVal Value As String)
            m_ServerName = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Adds a virtual directory called name under the Root of the site and points it at LocalPath.
    ''' It needs either IISWebNumber or DomainName. With only the domain set, FindIISNumber resolves
    ''' the number, and if no site matches, the function leaves early and returns the Boolean
    ''' default, False. ADSI errors are rethrown once the entries have been disposed.
    ''' </summary>
    Function CreateVirtualDirectory(ByVal name As String, ByVal isIsolated As Boolean, ByVal webMode As defWebMode) As Boolean
        If m_IISWebNumber = 0 And m_DomainName = "" Then
            Return False
        Else
            If m_IISWebNumber = 0 And m_DomainName <> "" Then
                FindIISNumber(webMode)
            End If

            If m_IISWebNumber = 0 And m_DomainName <> "" Then
                Exit Function
            End If

            Dim booRes As Boolean = True
            Dim strPath As String = "IIS://" & m_ServerName & "/W3SVC/" & m_IISWebNumber.ToString
            Dim dirWeb As DirectoryEntry = New DirectoryEntry(strPath)
            Dim dirAppRoot As DirectoryEntry
            Dim dirVirtual As DirectoryEntry

            Try
                ' Root must already exist; otherwise Find throws and the Catch rethrows the
                ' exception.
                dirAppRoot = dirWeb.Children.Find("Root", "IIsWebVirtualDir")
                dirVirtual = dirAppRoot.Children.Add(name, "IIsWebVirtualDir")

                dirVirtual.Properties("AccessRead").Add(True)
                dirVirtual.Properties("Path").Insert(0, m_LocalPath)
                If isIsolated Then
                    ' AppCreate makes the new directory an application root of its own instead of
                    ' a plain folder.
                    dirVirtual.Invoke("AppCreate", New Object() {True})
                End If
                ' Changes are committed from the new child up to the site entry.
                dirVirtual.CommitChanges()
                dirAppRoot.CommitChanges()
                dirWeb.CommitChanges()
            Catch ex As Exception
                booRes = False
                Throw ex
            Finally
                If Not dirVirtual Is Nothing Then dirVirtual.Dispose()
                If Not dirAppRoot Is Nothing Then dirAppRoot.Dispose()
                dirWeb.Dispose()
            End Try

            Return booRes
        End If
    End Function
    ''' <summary>
    ''' Creates a site for DomainName on the given port. It first looks for a site with the same
    ''' mode-specific ServerComment and throws if one exists; a preset IISWebNumber together with a
    ''' domain also throws. Otherwise the site takes the first free number from FindNewIISNumber,
    ''' and if none of 1 to 1000 is free the function exits with the Boolean default, False. A
    ''' preset number with an empty domain is used directly.
    ''' </summary>
    Public Function CreateWebsite(ByVal port As Short, ByVal webMode As defWebMode) As Boolean
        If m_IISWebNumber = 0 And m_DomainName = "" Then
            Return False
        Else
            Dim envName As String
            Dim bindingName As String
            If m_IISWebNumber = 0 And m_DomainName <> "" Then
                FindIISNumber(webMode)
            End If
            If m_IISWebNumber > 0 And m_DomainName <> "" Then
                Throw New Exception("Domain: " & m_DomainName & " already exists!")
            End If

            Dim strPath As String = "IIS://" & m_ServerName & "/W3SVC"
            Dim dirWeb As DirectoryEntry = New DirectoryEntry(strPath)
            Dim idx As Integer = m_IISWebNumber
            Dim booRes As Boolean = True
            ' For example, example.com becomes example_com, so Staging gives the ServerComment
            ' stg_example_com and the application names stg_example_com_app.
            Dim folderName As String = Replace(m_DomainName, ".", "_")


            '*************************************************************************************************
            ' SET THE DEV or STAGING or PRODUCTION VARIABLES
            '*************************************************************************************************
            Select Case webMode
                Case defWebMode.Development
                    envName = "dev_"
                    bindingName = "dev."
                Case defWebMode.Staging
                    envName = "stg_"
                    bindingName = "stage."
                Case defWebMode.Production
                    envName = "www_"
                    bindingName = "www."
            End Select

            If idx = 0 Then ' add a new website to the server
                FindNewIISNumber()
                idx = m_IISWebNumber
                If idx = 0 Then
                    Exit Function
                End If
            End If
            Dim dirWebSite As DirectoryEntry
            Dim dirRoot As DirectoryEntry
            Try
                dirWebSite = dirWeb.Children.Add(idx.ToString, "IISWebServer")
                dirWebSite.Properties("ServerAutoStart").Add(1)
                dirWebSite.Properties("ServerComment").Insert(0, envName & folderName)
                dirWebSite.Properties("FrontPageWeb").Insert(0, 1)
                dirWebSite.Properties("AppFriendlyName").Insert(0, envName & folderName & "_app")
                dirWebSite.Properties("AppPackageName").Insert(0, envName & folderName & "_app")
                dirWebSite.Properties("AppIsolated").Insert(0, 2)
                ' Host-header binding of the form ":port:prefix.domain", for example
                ' ":80:stage.example.com", with the IP part left empty.
                dirWebSite.Properties("ServerBindings").Insert(0, ":" & port.ToString & ":" & bindingName & m_DomainName)
                If webMode = defWebMode.Production Then
                    ' Production also answers on the bare domain; inserting at index 0 puts this
                    ' binding ahead of the www one.
                    dirWebSite.Properties("ServerBindings").Insert(0, ":" & port.ToString & ":" & m_DomainName)
                End If
                dirWebSite.Properties("ServerState").Insert(0, 2)
                dirRoot = dirWebSite.Children.Add("ROOT", "IIsWebVirtualDir")
                dirRoot.Properties("FrontPageWeb").Add(1)
                ' AppRoot has to be the metabase path of this same site, so it reuses idx.
                dirRoot.Properties("AppRoot").Insert(0, "/LM/W3SVC/" & idx.ToString & "/Root")
                dirRoot.Properties("AppFriendlyName").Insert(0, "app_" & envName & folderName)
                dirRoot.Properties("AppPackageName").Insert(0, envName & folderName & "_app")
                dirRoot.Properties("AppIsolated").Insert(0, 2)
                ' With the default LocalPath, the content folder becomes, for example,
                ' c:\inetpub\wwwroot\example_com.
                dirRoot.Properties("Path").Insert(0, m_LocalPath & "\" & m_DomainName.Replace(".", "_"))
                dirRoot.Properties("AuthFlags").Insert(0, 5)
                dirRoot.Properties("DirBrowseFlags").Insert(0, 1073741886)
                dirRoot.Properties("DefaultDoc").Insert(0, "default.aspx,default.asp,index.asp,index.html,index.htm,index.aspx,index.php,default.htm")
                dirRoot.Properties("AccessFlags").Insert(0, 513)
                dirRoot.Invoke("AppCreate", New Object() {True})
                ' Commits run from the child to the site to the W3SVC parent, and only then are
                ' the entries closed.
                dirRoot.CommitChanges()
                dirWebSite.CommitChanges()
                dirWeb.CommitChanges()

                dirRoot.Close()
                dirWebSite.Close()
                dirWeb.Close()



                dirRoot.Dispose()
                dirWebSite.Dispose()
                dirWeb.Dispose()
            Catch ex As Exception
                Throw ex
            End Try

            dirRoot = Nothing
            dirWebSite = Nothing
            dirWeb = Nothing

            Return booRes
        End If
    End Function

    ''' <summary>
    ''' Returns one "number - ServerComment" line for each site found among the numbers 1 to 1000.
    ''' Every line ends with vbCrLf before the Split, so the array ends with an empty element. With
    ''' no sites at all, the array holds a single empty string.
    ''' </summary>
    Function ListAllSites() As String()
        Dim dirWeb As DirectoryEntry
        Dim dirWebSite As DirectoryEntry
        Dim strPath As String = "IIS://" & m_ServerName & "/W3SVC"
        Dim Websites As String
        Dim i As Integer
        dirWeb = New DirectoryEntry(strPath)
        'Get All Sites on  the server
        For i = 1 To 1000
            ' Releases the entry kept from the previous pass; the exception raised when there is
            ' none is swallowed.
            Try
                dirWebSite.Close()
                dirWebSite.Dispose()
            Catch ex As Exception

            End Try
            dirWebSite = Nothing
            Try
                dirWebSite = dirWeb.Children.Find(i.ToString, "IISWebServer")
                ' If the comment cannot be read, the line is just "n - ".
                Websites = Websites & i.ToString & " - " & GetSingleValueProperty(dirWebSite, "ServerComment") & vbCrLf
            Catch ex As Exception
                ' a deleted site leaves a gap in the numbers: the later ones are still listed
                Continue For
            End Try
        Next
        Try
            dirWebSite.Close()
            dirWebSite.Dispose()
        Catch ex As Exception

        End Try
        dirWebSite = Nothing
        dirWeb.Close()
        dirWeb.Dispose()
        dirWeb = Nothing

        'Return an array with the information of the sites on the
        'server
        Return Split(Websites, vbCrLf)
    End Function

#Region "Support Functions"
    ''' <summary>
    ''' Reads a property's Value as text. Any failure, such as a missing property or a Nothing
    ''' value, gives an empty string instead of an exception.
    ''' </summary>
    Private Function GetSingleValueProperty(ByVal ds As DirectoryEntry, ByVal propertyName As String) As String
        Dim ret As String = ""

        Try
            ret = ds.Properties(propertyName).Value.ToString
        Catch ex As Exception
            'do nothing, leave string empty
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Scans the site numbers 1 to 1000 and stores in IISWebNumber the first one whose
    ''' ServerComment equals the mode prefix plus the underscored domain, for example
    ''' dev_example_com for Development. If none matches, IISWebNumber keeps its old value, which
    ''' the callers read as not found.
    ''' </summary>
    Private Sub FindIISNumber(ByVal webMode As defWebMode)
        If m_DomainName = "" Then Exit Sub
        Dim envName As String
        Dim bindingName As String
        Dim strPath As String = "IIS://" & m_ServerName & "/W3SVC"

        '*************************************************************************************************
        ' SET THE DEV or STAGING or PRODUCTION VARIABLES
        '*************************************************************************************************
        Select Case webMode
            Case defWebMode.Development
                envName = "dev_"
                bindingName = "dev."
            Case defWebMode.Staging
                envName = "stg_"
                bindingName = "stage."
            Case defWebMode.Production
                envName = "www_"
                bindingName = "www."
        End Select

        Dim i As Integer
        For i = 1 To 1000
            Dim dirWebSite As DirectoryEntry
            Try
                ' The constructor only records the path. A missing site shows up when the property
                ' is read, and GetSingleValueProperty turns that into an empty string that never
                ' matches.
                dirWebSite = New DirectoryEntry(strPath & "/" & i.ToString)
                If GetSingleValueProperty(dirWebSite, "ServerComment") = envName & Replace(m_DomainName, ".", "_") Then
                    m_IISWebNumber = i
                    Exit For
                End If
            Catch ex As Exception
                ' Other failures are shown in a message box, and the scan continues with the next
                ' number.
                MsgBox(i.ToString & " " & strPath & i.ToString & "/" & vbCrLf & ex.ToString)
            Finally
                dirWebSite.Close()
                dirWebSite.Dispose()
                dirWebSite = Nothing
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Sets IISWebNumber to the lowest number from 1 to 1000 that has no IISWebServer child under
    ''' W3SVC, detected by Children.Find throwing. If every number is taken, the field keeps its old
    ''' value. An empty DomainName makes it do nothing.
    ''' </summary>
    Private Sub FindNewIISNumber()
        If m_DomainName = "" Then Exit Sub
        Dim dirWeb As DirectoryEntry
        Dim dirWebSite As DirectoryEntry
        Dim idx As Integer = 0
        Dim strPath As String = "IIS://" & m_ServerName & "/W3SVC"
        dirWeb = New DirectoryEntry(strPath)
        For idx = 1 To 1000
            Try
                dirWebSite.Close()
                dirWebSite.Dispose()
            Catch ex As Exception

            End Try
            dirWebSite = Nothing
            Try
                dirWebSite = dirWeb.Children.Find(idx.ToString, "IISWebServer")
            Catch ex As Exception
                m_IISWebNumber = idx
                Exit For
            End Try
        Next

        Try
            dirWebSite.Close()
            dirWebSite.Dispose()
        Catch ex As Exception

        End Try
        dirWebSite = Nothing

        dirWeb.Close()
        dirWeb.Dispose()
        dirWeb = Nothing
    End Sub
#End Region

End Class
