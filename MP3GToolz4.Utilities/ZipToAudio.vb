''' <summary>
''' Unpacks a karaoke zip. Each entry is written as the zip's own name with the entry's lower-case
''' extension (C:\k\song.zip with Track01.CDG gives C:\k\song.cdg), and the graphics and audio
''' names written are kept; both stay "" until found.
''' </summary>
Public Class ZipToAudio
    Private ST As AudioToZip.ActionStatusHandler
    Private _CancelFlag As Boolean = False
    Private Shared ReadOnly AudioExtensions As String() = {".wav", ".mp3", ".ape", ".flac", ".wma", ".ogg"}

    Public Property ZipFilename As String = ""
    Public Property DeleteOldFiles As Boolean = True

    Private _GraphicsFilename As String = ""
    Public ReadOnly Property GraphicsFilename As String
        Get
            Return _GraphicsFilename
        End Get
    End Property

    Private _AudioFilename As String = ""
    Public ReadOnly Property AudioFilename As String
        Get
            Return _AudioFilename
        End Get
    End Property

    Public Sub New(ByVal eventProc As AudioToZip.ActionStatusHandler)
        ST = eventProc
    End Sub

    ''' <summary>
    ''' Unpacks beside the zip; with DeleteOldFiles the zip goes once every entry is out.
    ''' </summary>
    Public Sub DoAction()
        If Unzip(IO.Path.GetDirectoryName(ZipFilename)) AndAlso DeleteOldFiles Then
            IO.File.SetAttributes(ZipFilename, IO.FileAttributes.Normal)
            IO.File.Delete(ZipFilename)
        End If
    End Sub

    Public Sub UnzipForPlay(ByVal destFolder As String)
        Unzip(destFolder)
    End Sub

    ''' <summary>
    ''' False when cancelled or the zip can't be read; a file cut short by a cancel is removed.
    ''' </summary>
    Private Function Unzip(ByVal folder As String) As Boolean
        Dim name As String = IO.Path.GetFileNameWithoutExtension(ZipFilename)
        folder = New ZenviMex.AppBlocks.WindowsForms.File().FixPath(folder)
        Try
            Using zip As New ICSharpCode.SharpZipLib.Zip.ZipFile(ZipFilename)
                Dim total As Long = 1, done As Long = 0 ' from 1, so an empty zip divides safely
                For Each entry As ICSharpCode.SharpZipLib.Zip.ZipEntry In zip
                    total += entry.Size
                Next
                Dim buffer(81919) As Byte
                For Each entry As ICSharpCode.SharpZipLib.Zip.ZipEntry In zip
                    If Not entry.IsFile Then Continue For
                    Dim ext As String = IO.Path.GetExtension(entry.Name).ToLower(Globalization.CultureInfo.CurrentCulture)
                    Dim target As String = folder & name & ext
                    Using source As IO.Stream = zip.GetInputStream(entry), dest As IO.Stream = IO.File.Create(target)
                        Dim n As Integer = source.Read(buffer, 0, buffer.Length)
                        While n > 0 And Not _CancelFlag
                            dest.Write(buffer, 0, n)
                            done += n
                            ST(CInt(done * 100 \ total), _CancelFlag)
                            n = source.Read(buffer, 0, buffer.Length)
                        End While
                    End Using
                    If _CancelFlag Then
                        IO.File.Delete(target)
                        Return False
                    End If
                    If ext = ".cdg" Then _GraphicsFilename = target
                    If Array.IndexOf(AudioExtensions, ext) >= 0 Then _AudioFilename = target
                Next
            End Using
        Catch ex As Exception
            Return False
        End Try
        ST(100, _CancelFlag)
        Return True
    End Function
End Class
