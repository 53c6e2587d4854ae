' Fills in cue points for a playlist by measuring, with a MediaRenderer, each unplayed item that
' already has a non-zero CueOut. DetectCuePoints does the work on the caller's thread, and
' DetectCuePointsThread runs the same loop on one background thread, ending it through the shared
' cancel flag.
Imports System.Threading

Public Class DetectCuePoints
    Private _CancelFlag As Boolean = False
    Private _Playlist As Playlist

    Public Property Playlist() As Playlist
        Get
            Return _Playlist
        End Get
        Set(ByVal Value As Playlist)
            _Playlist = Value
        End Set
    End Property

    Private Sub RenderProgress(ByVal percentDone As Integer, ByVal bytesDone As Single, ByVal bytesTotal As Single, ByVal elapsedTime As Single)

    End Sub

    Public Overridable Sub [Start]()
        Dim r As MediaRenderer

        r = New MediaRenderer(AddressOf RenderProgress)

        _CancelFlag = False

        r.Threshold = -50

        '//Loop through each item in the playlist
        For i As Integer = 0 To _Playlist.Count - 1
            If _CancelFlag Then Exit For

            '//Skip over items that have already been played
            If _Playlist(i).Played = True Then Continue For

            ' Items whose CueOut is zero are skipped and keep no cue points.
            If _Playlist(i).CueOut <> 0.0F Then
                r.CueIn = 0.0F
                r.CueOut = 1.0F

                r.RenderCuePoints(_Playlist(i).FileName)

                _Playlist(i).CueIn = r.CueIn
                ' Example: Duration 200 and a measured r.CueOut of 195 store CueOut 5, the amount
                ' PlaylistPlayer subtracts from the stream length.
                _Playlist(i).CueOut = _Playlist(i).Duration - r.CueOut
            End If

            Thread.Sleep(1000)
        Next
    End Sub

    Public Overridable Sub [Stop]()
        _CancelFlag = True
    End Sub
End Class

Public Class DetectCuePointsThread
    Inherits DetectCuePoints

    Private _thSubThread As System.Threading.Thread

    Public Overrides Sub [Start]()
        ' Only one worker is created; after it ends on its own the field still holds it, so Start
        ' does nothing again until Stop clears it.
        If _thSubThread Is Nothing Then

            Me._thSubThread = New Thread(AddressOf MyBase.Start)

            _thSubThread.Name = "Detect Cue Points"

            _thSubThread.IsBackground = True
            _thSubThread.Start()
        End If
    End Sub

    Public Overrides Sub [Stop]()
        If Not _thSubThread Is Nothing Then
            MyBase.Stop()

            ' Waits until the worker has finished the file it is measuring and ended, so a later
            ' Start cannot run a second worker beside it.
            While Not _thSubThread.Join(100)
                Debug.WriteLine("DetectCuePoints() Stop: " & Environment.TickCount.ToString)
            End While

            _thSubThread = Nothing
        End If
    End Sub

    Public Function GetInternalThreadState() As Threading.ThreadState
        Return _thSubThread.ThreadState
    End Function

End Class
