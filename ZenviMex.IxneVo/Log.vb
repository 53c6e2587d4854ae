Imports System.Reflection
Imports System.IO
Imports System.Diagnostics

Public Class Log
    ''' <summary>
    ''' Runs once, before Log is first used. It creates the log folder beside the assembly and
    ''' clears the previous run's files through Utils.FileDelete. Failures are ignored, so later
    ''' writes may fail silently.
    ''' </summary>
    Shared Sub New()
        Dim m_filePath As String = Path.GetDirectoryName(Path.GetFullPath( _
            System.Reflection.Assembly.GetExecutingAssembly().Location))
        ' Ensures "log\..." joins onto the folder as a valid path.
        If Not m_filePath.EndsWith("\") Then m_filePath &= "\"
        Try
            Directory.CreateDirectory(m_filePath & "log")
            Utils.FileDelete(m_filePath & "log\KGR3.Trace.log")
            Utils.FileDelete(m_filePath & "log\IxneVo.log")
        Catch ex As Exception

        End Try
    End Sub

    ' This method is used to write to the "IxneVo.log" file. First we
    ' get the location of the currently executing assembly. We use this to find
    ' the path of the log folder.
    ' Then we open the log file and write to it using the same style as 
    ' Console.WriteLine(string formatstring, params object[] args)
    '
    Public Overloads Shared Sub Write(ByVal strFormat As String, ByVal ParamArray arg() As Object)
        Dim m_filePath As String = Path.GetDirectoryName(Path.GetFullPath( _
            System.Reflection.Assembly.GetExecutingAssembly().Location))
        If Not m_filePath.EndsWith("\") Then m_filePath &= "\"
        Try
            Dim message As String
            Dim os As StreamWriter
            Try
                ' Note: In VB "Using" gets replaced with Try/Finally
                ' Due to scoping, we can't use it
                os = New StreamWriter(m_filePath & "log\IxneVo.log", True)
                os.BaseStream.Seek(0, SeekOrigin.End)
                ' Date and time formats follow the current culture.
                os.Write(System.DateTime.Now.ToShortDateString + " " + _
                    System.DateTime.Now.ToLongTimeString + " ")
                ' A format string with more placeholders than arguments throws here. The catch
                ' below drops the entry silently.
                os.WriteLine(strFormat, arg)
                os.Close()
                message = String.Format(strFormat, arg)
            Catch se As Exception
                ' Nothing else we can do. The file is closed, dropping the unwritten entry, so
                ' later writes can open it.
                Try
                    os.BaseStream.Close()
                Catch
                End Try
                Return
            End Try
        Finally
        End Try
    End Sub

    'Log写在指定的文件中
    Public Overloads Shared Sub Write(ByVal filename As String, ByVal strFormat As String)
        ' Writes strFormat verbatim, without String.Format, so braces stay literal. The folder is
        ' created if missing.
        Dim m_filePath As String = Path.GetDirectoryName(filename)
        If Not m_filePath.EndsWith("\") Then m_filePath &= "\"
        If Not Directory.Exists(m_filePath) Then
            Try
                Directory.CreateDirectory(m_filePath)
            Catch ex As Exception
                ' Folder creation errors only reach Debug output. Opening the file then fails, and
                ' the catch below drops the entry.
                Debug.WriteLine(ex.ToString)
            End Try
        End If
        Dim os As StreamWriter
        Try
            ' Note: In VB "Using" gets replaced with Try/Finally
            ' Due to scoping, we can't use it
            os = New StreamWriter(filename, True)
            os.BaseStream.Seek(0, SeekOrigin.End)
            os.Write(System.DateTime.Now.ToShortDateString + " " + _
                System.DateTime.Now.ToLongTimeString + " ")
            ' Each entry ends with CR LF.
            os.Write(strFormat + vbCrLf)
            os.Close()
        Catch e As Exception
            ' Nothing else we can do. The file is closed, dropping the unwritten entry, so later
            ' writes can open it.
            Try
                os.BaseStream.Close()
            Catch
            End Try
            Debug.WriteLine(e.ToString)
            Return
        Finally
        End Try
    End Sub

End Class
