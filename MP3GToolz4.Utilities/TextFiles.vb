' Writes a string to a file, replacing any existing file, and reads a whole file back as one
' string, with a fallback when the file is missing.
Option Strict On
Option Explicit On
Imports System.IO
Public Module TextFiles
    Public Sub WriteTextFile(ByVal filename As String, ByVal inData As String)
        If File.Exists(filename) Then
            Kill(filename)
        End If
        Dim sWriter As New StreamWriter(filename)
        ' A failed write still closes the file.
        Try
            sWriter.AutoFlush = True
            sWriter.Write(inData)
        Finally
            sWriter.Close()
        End Try
        sWriter = Nothing
    End Sub
    Public Function ReadTextFile(ByVal filename As String, ByVal defaultValue As String) As String
        If File.Exists(filename) Then
            Dim sReader As New StreamReader(filename)
            ReadTextFile = sReader.ReadToEnd
            sReader.Close()
            sReader = Nothing
        Else
            ' A missing file returns defaultValue instead of throwing, so callers can pass the
            ' value a first run should see.
            ReadTextFile = defaultValue
        End If
    End Function

End Module
