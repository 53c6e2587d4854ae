Imports System.IO
Imports System.Reflection

''' <summary>
''' This class provides methods to retrieve information built into a WinForm/WebForm project
''' at compile time. This includes copyright, product name and files version.
''' </summary>
Public Class VersionResource

    ' local vars
    '---------------
    Private _name As String
    Private _copyright As String
    Private _product As String
    Private _version As String

    ''' <summary>
    ''' Holds a file path rather than a bare assembly name, since it is passed to File.Exists and
    ''' Assembly.LoadFile, which needs an absolute path.
    ''' </summary>
    Public Property AssemblyName() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Property Copyright() As String
        Get
            Return _copyright
        End Get
        Set(ByVal Value As String)
            _copyright = Value
        End Set
    End Property

    ''' <summary>
    ''' Refresh fills this from the assembly's title attribute, not its product attribute.
    ''' </summary>
    Public Property ProductName() As String
        Get
            Return _product
        End Get
        Set(ByVal Value As String)
            _product = Value
        End Set
    End Property

    Public Property ProductVersion() As String
        Get
            Return _version
        End Get
        Set(ByVal Value As String)
            _version = Value
        End Set
    End Property

    ' methods
    '---------------
    Public Sub Refresh()
        Call LoadVersionInfo()
    End Sub

    Private Sub LoadVersionInfo()
        ' Nothing also equals "" in this VB comparison, so an unset path returns early and leaves
        ' every field unchanged.
        If _name = "" Then
            Exit Sub
        End If

        If File.Exists(_name) = False Then
            Exit Sub
        End If

        Dim objFileData As FileVersionInfo
        Dim objAssembly As [Assembly]
        Dim objAttrAsmComp As AssemblyCompanyAttribute
        Dim objAttrAsmCopyr As AssemblyCopyrightAttribute
        Dim objAttrAsmDesc As AssemblyDescriptionAttribute
        Dim objAttrAsmProdName As AssemblyProductAttribute
        Dim objAttrAsmTitle As AssemblyTitleAttribute
        Dim objAttrAsmTrademark As AssemblyTrademarkAttribute

        objFileData = FileVersionInfo.GetVersionInfo(_name)
        ' Set before any assembly load, so a file that exists but is not a .NET assembly still
        ' yields a version.
        _version = objFileData.FileVersion.ToString

        Try
            objAssembly = [Assembly].LoadFile(_name)
        Catch objException As Exception
            ' do nothing
        End Try

        ' If LoadFile failed, objAssembly is Nothing, the lookup throws and is caught, and the
        ' attribute variable stays Nothing, as it does when the attribute is absent.
        Try
            objAttrAsmTitle = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyTitleAttribute)), AssemblyTitleAttribute)
        Catch objException As Exception
            ' do nothing
        End Try

        Try
            objAttrAsmProdName = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyProductAttribute)), AssemblyProductAttribute)
        Catch objException As Exception
            ' do nothing
        End Try

        Try
            objAttrAsmDesc = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyDescriptionAttribute)), AssemblyDescriptionAttribute)
        Catch objException As Exception
            ' do nothing
        End Try

        Try
            objAttrAsmComp = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyCompanyAttribute)), AssemblyCompanyAttribute)
        Catch objException As Exception
            ' do nothing
        End Try

        Try
            objAttrAsmCopyr = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyCopyrightAttribute)), AssemblyCopyrightAttribute)
        Catch objException As Exception
            ' do nothing
        End Try

        Try
            objAttrAsmTrademark = CType(Attribute.GetCustomAttribute(objAssembly, GetType(AssemblyTrademarkAttribute)), AssemblyTrademarkAttribute)
        Catch objException As Exception
            ' do nothing
        End Try

        ' A Nothing title attribute throws here and is caught, leaving _product at its earlier
        ' value.
        Try
            _product = objAttrAsmTitle.Title.ToString
        Catch objException As Exception
            ' do nothing
        End Try

        Try
            _copyright = objAttrAsmCopyr.Copyright.ToString
        Catch objException As Exception
            ' do nothing
        End Try

    End Sub

End Class
