Imports Un4seen.BassLib21

''' <summary>
''' Decodes a file through BASS and finds its cue points: CueIn is where the sound first rises
''' above Threshold (dB), CueOut where it last falls below it, both in seconds from the start.
''' </summary>
Public Class MediaRenderer
    Public Delegate Sub RenderProgress(ByVal percentDone As Integer, ByVal bytesDone As Single, ByVal bytesTotal As Single, ByVal elapsedTime As Single)

    Private _rp As RenderProgress
    Public Threshold As Single = -40
    Public CueIn As Single = 0
    Public CueOut As Single = 1

    Public Sub New(ByVal rp As RenderProgress)
        _rp = rp
    End Sub

    Public Sub RenderCuePoints(ByVal file As String)
        Dim handle As Integer = Bass.BASS_StreamCreateFile(0, file, 0, 0, Bass.StreamCreateFile.BASS_STREAM_DECODE)
        If handle = 0 Then Exit Sub
        Dim total As Long = Bass.BASS_StreamGetLength(handle)
        Dim limit As Double = 32768 * 10 ^ (Threshold / 20)
        Dim buf(881) As Short ' 10 ms of 44.1 kHz 16-bit stereo
        Dim done As Long = 0, first As Long = -1, last As Long = -1
        Dim started As Date = Now
        Do
            Dim n As Integer = Bass.BASS_ChannelGetData(handle, buf(0), 1764)
            If n <= 0 Then Exit Do
            Dim peak As Integer = 0
            For i As Integer = 0 To n \ 2 - 1
                peak = Math.Max(peak, Math.Abs(CInt(buf(i))))
            Next
            If peak > limit Then
                If first < 0 Then first = done
                last = done + n
            End If
            done += n
            If total > 0 Then _rp(CInt(done * 100 \ total), done, total, CSng((Now - started).TotalSeconds))
        Loop
        If first >= 0 Then
            CueIn = CSng(Bass.BASS_ChannelBytes2Seconds(handle, first))
            CueOut = CSng(Bass.BASS_ChannelBytes2Seconds(handle, last))
        End If
        Bass.BASS_StreamFree(handle)
    End Sub
End Class
