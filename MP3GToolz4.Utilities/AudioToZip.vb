' Packs the graphics file and the audio file into one zip archive with the CDZipNET component,
' then optionally deletes both sources. DoAction calls ZipFile, which sets up a flat archive
' holding bare file names, stamps it with a comment naming the entry assembly's product and
' version, and checks the component's error code. Progress arrives through the ZipMajorStatus
' event and is passed to the constructor's status handler, and the handler's cancel flag is handed
' back to the component. A non-OK result sets _ErrorFlag, which keeps the sources.
Imports System.IO

Public Class AudioToZip
#Region "Code"
#Region "API Calls"
#End Region
#Region "Global Variables"
    Private ST As ActionStatusHandler
    Private _CancelFlag As Boolean = False
    ''' <summary>
    ''' Set by ZipFile on any non-OK error code and read by DoAction; nothing resets it.
    ''' </summary>
    Private _ErrorFlag As Boolean = False
#End Region
#Region "Properties"
    Private _GraphicsFilename As String = ""
    Private _AudioFilename As String = ""
    Private _ZipFilename As String = ""
    Public Property ZipFilename() As String
        Get
            Return _ZipFilename
        End Get
        Set(ByVal Value As String)
            _ZipFilename = Value
        End Set
    End Property
    Public Property GraphicsFilename() As String
        Get
            Return _GraphicsFilename
        End Get
        Set(ByVal Value As String)
            _GraphicsFilename = Value
        End Set
    End Property
    Public Property AudioFilename() As String
        Get
            Return _AudioFilename
        End Get
        Set(ByVal Value As String)
            _AudioFilename = Value
        End Set
    End Property
    Private _DeleteOldFiles As Boolean = True
    Public Property DeleteOldFiles() As Boolean
        Get
            Return _DeleteOldFiles
        End Get
        Set(ByVal Value As Boolean)
            _DeleteOldFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed unchanged to the component; the default is 9.
    ''' </summary>
    Private _CompressionFactor As Int32 = 9
    Public Property CompressionFactor() As Int32
        Get
            Return _CompressionFactor
        End Get
        Set(ByVal Value As Int32)
            _CompressionFactor = Value
        End Set
    End Property
#End Region
    Public Delegate Sub ActionStatusHandler(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
    Public Sub New(ByVal eventProc As ActionStatusHandler)
        ST = eventProc
    End Sub
    ''' <summary>
    ''' Builds a path in the zip's folder from the zip's base name and the original item's
    ''' lowercased extension. It records that path as the graphics file for .cdg, or as the audio
    ''' file for the listed audio types. For example, zip C:\K\song.zip with item Track.MP3 gives
    ''' C:\K\song.mp3, which becomes _AudioFilename; other extensions are returned without touching
    ''' either field.
    ''' </summary>
    Private Function UnzipRename(ByVal zipFilename As String, ByVal originalFilename As String) As String
        Dim strFind As String
        Dim strFile As String
        Dim strName As String
        strFile = Path.GetDirectoryName(zipFilename)
        strName = Path.GetFileNameWithoutExtension(zipFilename)
        strFind = Path.GetExtension(originalFilename).ToLower(System.Globalization.CultureInfo.CurrentCulture)
        If Not strFile.EndsWith("\") Then strFile += "\"
        If strFind = ".cdg" Then
            _GraphicsFilename = strFile & strName & strFind
        ElseIf strFind = ".wav" Then
            _AudioFilename = strFile & strName & strFind
        ElseIf strFind = ".mp3" Then
            _AudioFilename = strFile & strName & strFind
        ElseIf strFind = ".ape" Then
            _AudioFilename = strFile & strName & strFind
        ElseIf strFind = ".flac" Then
            _AudioFilename = strFile & strName & strFind
        ElseIf strFind = ".wma" Then
            _AudioFilename = strFile & strName & strFind
        ElseIf strFind = ".ogg" Then
            _AudioFilename = strFile & strName & strFind
        End If
        Return strFile & strName & strFind
    End Function
    Private Sub ZipFile()
        Dim ZIP As CDZipNET.CDZipNET
        ZIP = New CDZipNET.CDZipNET
        AddHandler ZIP.ZipMajorStatus, AddressOf ZipMajorStatus
        ZIP.ZIPFile = _ZipFilename
        ZIP.BackgroundProcessFlag = False
        ZIP.MajorStatusFlag = True ' Start of each file, percent, cancel ability
        ZIP.RenameCallbackFlag = False
        ' Each path is wrapped in double quotes and the two are separated by a space, so a path
        ' containing spaces stays a single item.
        ZIP.ItemList = """" & _GraphicsFilename & """ """ & _AudioFilename & """"

        ZIP.CompressionFactor = _CompressionFactor

        ZIP.NoDirectoryEntriesFlag = True
        ZIP.NoDirectoryNamesFlag = True
        ZIP.RecurseFlag = False

        ZIP.QuietFlag = True
        ZIP.AllQuiet = True

        Dim vr As VersionResource

        vr = New VersionResource
        vr.AssemblyName = System.Reflection.Assembly.GetEntryAssembly().Location
        vr.Refresh()
        ZIP.Comment = "Created By " & vr.ProductName & " Version " & vr.ProductVersion

        vr = Nothing

        ZIP.AddCommentFlag = True

        ZIP.ActionDZ = CDZipNET.DZACTION.DZ_ZIP

        ' On failure the message box reports the code, and _ErrorFlag stops DoAction from deleting
        ' the sources.
        If ZIP.ErrorCode <> CDZipNET.ZIPRESPONSE.ZR_OK Then
            MsgBox("ZIP Error: " & ZIP.ErrorCode.ToString() & vbCrLf & _ZipFilename.ToString)
            _ErrorFlag = True
        End If
        RemoveHandler ZIP.ZipMajorStatus, AddressOf ZipMajorStatus
        ZIP = Nothing
    End Sub
    ''' <summary>
    ''' Each source has its own Try, so a failure on one does not stop the other, and attributes are
    ''' reset to Normal first so read-only files can be deleted.
    ''' </summary>
    Public Sub DoAction()
        ZipFile()
        If _ErrorFlag Then Exit Sub
        If _DeleteOldFiles Then
            Try
                System.IO.File.SetAttributes(_AudioFilename, IO.FileAttributes.Normal)
                System.IO.File.Delete(_AudioFilename)
            Catch ex As Exception
            End Try
            Try
                System.IO.File.SetAttributes(_GraphicsFilename, IO.FileAttributes.Normal)
                System.IO.File.Delete(_GraphicsFilename)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Replaces the item name with the path from UnzipRename; the date, time, attribute and rc
    ''' arguments are left as they are.
    ''' </summary>
    Private Sub UnZipRenameCallback(ByRef ItemName As String, ByRef iDate As UInt32, _
    ByRef iTime As UInt32, ByRef lAttrib As UInt32, ByVal OrigItemName As String, _
    ByRef rc As Int32)
        ItemName = UnzipRename(_ZipFilename, OrigItemName)
    End Sub
    Private Sub ZipMajorStatus(ByVal ItemName As String, _
ByVal Percent As Int32, ByRef bCancel As Int32)
        ST.Invoke(Percent, _CancelFlag)
        ' The cancel flag goes back as an integer: CInt(True) is -1 and CInt(False) is 0.
        bCancel = CInt(_CancelFlag)
    End Sub
#End Region
End Class
