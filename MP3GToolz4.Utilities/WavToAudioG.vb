' Converts a WAV file to MP3 or OGG by decoding it with BASS and piping the PCM through BassEnc
' into a lame or oggenc command line, then deletes the WAV. DoAction passes WavFilename to
' ConvertFile, which calls EncodeFile and then checks the _AudioFilename that EncodeFile set.
' EncodeFile reports progress through the handler given to the constructor. That handler can
' cancel through its ByRef flag, and a cancel also makes ConvertFile keep the WAV. An output file
' that already exists is not encoded again.
Imports Un4seen.BassLib21
Imports System.IO

Public Class WavToAudioG

    ''' <summary>
    ''' Values index EncodeCommands through CInt(Encoder): OGG is 0 and MP3 is 1, so this order
    ''' must match the array. WMA has no command there, so nothing is encoded for it.
    ''' </summary>
    Public Enum EncodeType
        OGG
        MP3
        WMA
    End Enum

    ''' <summary>
    ''' Chooses both the output extension and the command, so it must be set before DoAction.
    ''' </summary>
    Public Encoder As EncodeType = EncodeType.MP3
    ''' <summary>
    ''' cancelFlag is ByRef so the handler can set it to True. EncodeFile checks it after each
    ''' callback.
    ''' </summary>
    Public Delegate Sub ActionStatusHandler(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
    Private ST As ActionStatusHandler
    Private _CancelFlag As Boolean = False

    ''' <summary>
    ''' Upper bound 1 gives two slots: index 0 for oggenc and index 1 for lame.
    ''' </summary>
    Private EncodeCommands(1) As String
    Private _Bitrate As Short = 128
    Private _WavFilename As String = ""
    Private _AudioFilename As String = ""

    Public Property Bitrate() As Short
        Get
            Return _Bitrate
        End Get
        Set(ByVal Value As Short)
            _Bitrate = Value
        End Set
    End Property

    <System.ComponentModel.Category("Properties"), System.ComponentModel.Description("Returns/Sets WavFilename Property"), System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.ReadOnlyAttribute(False), System.ComponentModel.BindableAttribute(False), System.ComponentModel.DesignOnlyAttribute(False), System.ComponentModel.DefaultValueAttribute("")> _
     Public Property WavFilename() As String
        Get
            Return _WavFilename
        End Get
        Set(ByVal Value As String)
            _WavFilename = Value
        End Set
    End Property

    <System.ComponentModel.Category("Properties"), System.ComponentModel.Description("Returns/Sets AudioFilename Property"), System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.ReadOnlyAttribute(False), System.ComponentModel.BindableAttribute(False), System.ComponentModel.DesignOnlyAttribute(False), System.ComponentModel.DefaultValueAttribute("")> _
    Public Property AudioFilename() As String
        Get
            Return _AudioFilename
        End Get
        Set(ByVal Value As String)
            _AudioFilename = Value
        End Set
    End Property

    Public Sub New(ByVal eventProc As ActionStatusHandler)
        ST = eventProc
    End Sub

    Private Sub EncodeFile(ByVal filename As String, ByVal formHandle As Integer)
        Dim pcm As Integer
        Dim fileHelper As ZenviMex.AppBlocks.WindowsForms.File
        Dim bass1 As Bass
        Dim enc As BassEnc
        Dim wma As BassWMA
        Dim BB As Bass.BassBool
        ' Upper bound 20000 gives 20001 bytes, and each read asks for 20000.
        Dim Buffer As Byte() = New Byte(20000) {}
        Dim curTime As Integer
        Dim songLength As Integer
        Dim l As Integer
        Dim startTime As DateTime = System.DateTime.Now()
        Dim f As String

        fileHelper = New ZenviMex.AppBlocks.WindowsForms.File
        f = filename

        'Check to see if audio file exists, if it does don't re-encode
        If Encoder = EncodeType.MP3 Then
            ' Only the extension changes: "C:\k\song.wav" gives "C:\k\song.mp3", "C:\k\SONG.WAV"
            ' gives "C:\k\SONG.mp3".
            _AudioFilename = Path.ChangeExtension(f, ".mp3")
            ' An existing output ends the method early, and ConvertFile then finds that file and
            ' still deletes the WAV.
            If File.Exists(_AudioFilename) Then
                Exit Sub
            End If
        ElseIf Encoder = EncodeType.OGG Then
            _AudioFilename = Path.ChangeExtension(f, ".ogg")
            If File.Exists(_AudioFilename) Then
                Exit Sub
            End If
        Else
            ' For WMA, _AudioFilename keeps whatever value it had and no BASS setup happens.
            Exit Sub
        End If

        bass1 = New Bass
        wma = New BassWMA
        enc = New BassEnc

        BB = bass1.BASS_Init(0, 44100, 0, formHandle, 0)
        If BB = 0 Then
            MsgBox(bass1.BASS_GetErrorDescription(CType(bass1.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If
        BB = bass1.BASS_Start()
        If BB = 0 Then
            MsgBox(bass1.BASS_GetErrorDescription(CType(bass1.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If

        ' The lone "-" makes oggenc read PCM from standard input and makes lame take standard
        ' input as its source. BASS_Encode_Start feeds that input. Both commands take the rate
        ' from Bitrate.
        EncodeCommands(0) = "oggenc.exe -b " & _Bitrate & " -o """ & Path.ChangeExtension(f, ".ogg") & """ -"
        EncodeCommands(1) = "lame.exe -b " & _Bitrate & " - """ & Path.ChangeExtension(f, ".mp3") & """"

        ' Opened as a decoding stream, so data moves only when ChannelGetData is called in the
        ' loop below. On failure a message box is shown and the code carries on.
        pcm = bass1.BASS_StreamCreateFile(Bass.BassBool.False, filename, 0, 0, Bass.StreamCreateFile.BASS_STREAM_DECODE)
        If pcm = Nothing Then
            MsgBox(bass1.BASS_GetErrorDescription(CType(bass1.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If

        ' Whole seconds of audio, used as the denominator for progress.
        songLength = CInt(bass1.BASS_ChannelBytes2Seconds(pcm, bass1.BASS_StreamGetLength(pcm)))
        BB = BassEnc.BASS_Encode_Start(pcm, EncodeCommands(CInt(Encoder)), CType(4, BassEnc.BASS_ENCODE_STARTFLAGS), Nothing, 0)

        ' Each read pulls decoded PCM through the channel, which passes it to the encoder started
        ' on it, so this loop drives the encoding. The data left in Buffer is not used.
        While (bass1.BASS_ChannelIsActive(pcm) = Bass.BASS_ACTIVE_PLAYING)
            l = bass1.BASS_ChannelGetData(pcm, Buffer(0), 20000)
            ' Progress counts whole seconds, so 90 seconds into a 180-second file is reported as
            ' PercentDone(90, 180).
            curTime = CInt(bass1.BASS_ChannelBytes2Seconds(pcm, bass1.BASS_ChannelGetPosition(pcm)))
            ST(Percentage.PercentDone(curTime, songLength), _CancelFlag)
            ' Checked after the callback, so a cancel set there stops reading at once.
            If _CancelFlag Then
                Exit While
            End If
        End While

        ' Stopped before the stream is freed and before the delete below.
        BB = BassEnc.BASS_Encode_Stop(pcm)
        bass1.BASS_StreamFree(pcm)

        ' On cancel the part-written output is removed, and ConvertFile then keeps the WAV.
        If _CancelFlag Then
            If Encoder = EncodeType.MP3 Then
                File.Delete(_AudioFilename)
            ElseIf Encoder = EncodeType.OGG Then
                File.Delete(_AudioFilename)
            End If
        End If

        bass1.BASS_StreamFree(pcm)
        BB = bass1.BASS_Stop()

        If BB = 0 Then
            MsgBox(bass1.BASS_GetErrorDescription(CType(bass1.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If

        BB = bass1.BASS_Free()
        If BB = 0 Then
            MsgBox(bass1.BASS_GetErrorDescription(CType(bass1.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If
    End Sub

    ''' <summary>
    ''' The WAV is deleted afterwards only when the encoded file is there; a cancel or an encoding
    ''' that failed or never ran keeps it, as it may hold the only copy of the audio. Errors from
    ''' the delete are swallowed.
    ''' </summary>
    Private Sub ConvertFile(ByVal filename As String, ByVal formHandle As Integer)
        If filename Is Nothing Then Exit Sub

        If File.Exists(filename) Then
            EncodeFile(filename, formHandle)
        End If
        If _CancelFlag Or Not File.Exists(_AudioFilename) Then Exit Sub

        Try
            ' The equality holds only when ReadOnly is the sole attribute, so a file marked
            ' ReadOnly and Archive skips this step.
            If File.GetAttributes(filename) = FileAttributes.ReadOnly Then
                File.SetAttributes(filename, FileAttributes.Normal)
            End If
            File.Delete(filename)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Entry point. WavFilename must be set first, and a Nothing filename makes the call return at
    ''' once.
    ''' </summary>
    Public Sub DoAction(ByVal formHandle As IntPtr)
        ConvertFile(_WavFilename, formHandle.ToInt32)
    End Sub

End Class
