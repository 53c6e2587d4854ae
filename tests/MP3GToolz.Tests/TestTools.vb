Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>Helpers the test classes share.</summary>
Public Module TestTools

    ''' <summary>Runs a tool of this machine (ffmpeg, lame, oggenc) to a clean end; returns its standard output.</summary>
    Public Function Run(ByVal exe As String, ByVal args As String) As Byte()
        Using p As Process = Process.Start(New ProcessStartInfo(exe, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}), ms As New MemoryStream
            p.StandardOutput.BaseStream.CopyTo(ms)
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>The control of that name anywhere on the form.</summary>
    Public Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

End Module
