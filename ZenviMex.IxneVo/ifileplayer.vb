' Declares the members a media file player exposes: cue points, the length, volume, position and
' play state of its stream, the stream handle and file, two video target controls, capability
' flags, and load, cue, play, pause, stop, fade-out and close commands.
Imports System, System.Data, System.Web.HttpUtility, System.Text.Encoding
Public Interface iFilePlayer
    Enum FilePlayState
        Init
        Stopped
        Paused
        Running
    End Enum
    Property CueIn() As Single
    Property CueOut() As Single
    ReadOnly Property StreamLength() As Single
    Property StreamVolume() As Short
    Property StreamPosition() As Single
    ReadOnly Property StreamState() As FilePlayState
    Property StreamID() As Integer
    Property Filename() As String
    Property AudioKey() As Short
    Property VideoPreview() As System.Windows.Forms.Control
    Property VideoOutput() As System.Windows.Forms.Control
    ReadOnly Property UsesDirectShow() As Boolean
    ReadOnly Property SupportsDSP() As Boolean
    Sub Cue()
    Sub Pause()
    Sub [Stop]()
    Sub StopFade()
    Sub Play()
    Sub Close()
    Sub Load()
End Interface
