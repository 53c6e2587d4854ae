Imports System.Drawing
Imports System.IO
Imports Xunit
Imports ZenviMex.IxneVo

Public Class IxneVoPlaylistTests

    <Fact>
    Public Sub LogWriteAppendsTheFormattedLineToTheLogFile()
        Dim file As String = Path.Combine(Path.GetDirectoryName(GetType(Log).Assembly.Location), "log", "IxneVo.log")
        Log.Write("cue {0} at {1}", "song.mp3", 12)
        Assert.EndsWith(" cue song.mp3 at 12", IO.File.ReadAllLines(file).Last())
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub BitmapResizeKeepsTheAspectRatio()
        Dim src As New Bitmap(80, 40)
        Using g As Graphics = Graphics.FromImage(src)
            g.Clear(Color.Red)
        End Using
        Dim wide As Bitmap = BitmapResize.Resize(src, 40, 40, False, True)
        Assert.Equal(New Size(40, 20), wide.Size)
        Dim tall As Bitmap = BitmapResize.Resize(src, 60, 20, True, True)
        Assert.Equal(New Size(40, 20), tall.Size)
        Assert.Equal(Color.Red.ToArgb(), tall.GetPixel(20, 10).ToArgb())
    End Sub

End Class
