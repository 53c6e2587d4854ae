' Builds an interleaved image from an audio file and a graphics file: each frame is 2352 bytes of
' decoded audio followed by 96 bytes of graphics. DoAction starts BASS, LoadAudioFile opens a
' decoding stream into _StreamID, and RenameToBIN pulls audio from that stream frame by frame
' while reading the graphics file in step, then frees the stream; BASS is stopped last. After
' every frame, progress goes to the ActionStatusHandler given to the constructor, and the handler
' can cancel through its ByRef flag. The three filename properties must be set before DoAction.
Imports System.IO
Imports Un4seen.BassLib21

Public Class AudioToBin
#Region "Code"
#Region "API Calls"
#End Region
#Region "Global Variables"
    Private BB As Bass.BassBool
    Private Bass As New Bass
    Private BassFX As New BassFX
    Private BassWMA As New BassWMA
    Private BassFlac As New BassFlac
    Private BassCD As New BassCD
    Private _StreamID As Integer = 0
    Private ST As ActionStatusHandler
    ''' <summary>
    ''' Set only by the status handler through its ByRef argument and never reset, so an instance
    ''' that was cancelled stays cancelled.
    ''' </summary>
    Private _CancelFlag As Boolean = False
#End Region
#Region "Properties"
    Private _GraphicsFilename As String = ""
    Private _AudioFilename As String = ""
    Private _BinFilename As String = ""
    Public Property BinFilename() As String
        Get
            Return _BinFilename
        End Get
        Set(ByVal Value As String)
            _BinFilename = Value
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
    ''' <summary>
    ''' When True, a finished image whose length is a whole number of frames causes the audio and
    ''' graphics sources to be deleted.
    ''' </summary>
    Private _DeleteOldFiles As Boolean = True
    Public Property DeleteOldFiles() As Boolean
        Get
            Return _DeleteOldFiles
        End Get
        Set(ByVal Value As Boolean)
            _DeleteOldFiles = Value
        End Set
    End Property
#End Region
    Public Delegate Sub ActionStatusHandler(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
    Public Sub New(ByVal eventProc As ActionStatusHandler)
        ST = eventProc
    End Sub
    ''' <summary>
    ''' The decoder is picked from the lowercased extension: .wma, .cda and .flac use their own
    ''' add-ons, and anything else goes to core BASS. Every stream is made with BASS_STREAM_DECODE,
    ''' so its data is pulled with BASS_ChannelGetData rather than played; a zero handle means
    ''' failure.
    ''' </summary>
    Private Function LoadAudioFile() As Boolean
        If _AudioFilename Is Nothing Then Return False
        If _AudioFilename.ToLower(System.Globalization.CultureInfo.CurrentCulture).EndsWith(".wma") Then
            _StreamID = BassWMA.BASS_WMA_StreamCreateFile(CType(0, Bass.BassBool), _AudioFilename, 0, 0, BassWMA.WMACreateFile.BASS_SAMPLE_SOFTWARE Or BassWMA.WMACreateFile.BASS_STREAM_DECODE)
        ElseIf _AudioFilename.ToLower(System.Globalization.CultureInfo.CurrentCulture).EndsWith(".cda") Then
            _StreamID = BassCD.BASS_CD_StreamCreateFile(_AudioFilename, BassCD.CDStreamCreate.BASS_SAMPLE_SOFTWARE Or BassCD.CDStreamCreate.BASS_STREAM_DECODE)
        ElseIf _AudioFilename.ToLower(System.Globalization.CultureInfo.CurrentCulture).EndsWith(".flac") Then
            _StreamID = BassFlac.BASS_FLAC_StreamCreateFile(CType(0, Bass.BassBool), _AudioFilename, 0, 0, Bass.StreamCreateFile.BASS_SAMPLE_SOFTWARE Or Bass.StreamCreateFile.BASS_STREAM_DECODE)
        Else
            _StreamID = Bass.BASS_StreamCreateFile(CType(0, Bass.BassBool), _AudioFilename, 0, 0, Bass.StreamCreateFile.BASS_SAMPLE_SOFTWARE Or Bass.StreamCreateFile.BASS_STREAM_DECODE)
        End If
        If Not _StreamID <> 0 Then Return False
        Return True
    End Function
    Private Function StartBass(ByVal formHandle As IntPtr) As Boolean
        BB = Bass.BASS_Init(0, 44100, 0, formHandle.ToInt32(), 0)
        If BB = Bass.BassBool.FALSE Then Return False
        BB = Bass.BASS_Start()
        If BB = Bass.BassBool.FALSE Then Return False
        Return True
    End Function
    Private Sub StopBass()
        Bass.BASS_Stop()
        Bass.BASS_Free()
    End Sub
    Private Sub RenameToBIN(ByVal filename As String, ByVal formHandle As Integer)
        If filename Is Nothing Then Exit Sub
        Dim i As Integer
        Dim bytesRead As Integer
        Dim audioBlock() As Byte
        Dim cdgBuffer() As Byte
        Dim dataBuffer() As Byte
        Dim TotalBytes As Long
        Dim BytesDone As Long
        Dim DataSize As Int32
        Dim fs As FileStream
        Dim fs2 As FileStream
        Dim nStatus As Int32
        Dim bw As BinaryWriter
        Dim br As BinaryReader
        ' One frame is LoopMax audio bytes plus LoopMaxCDG graphics bytes, 2448 in all; the length
        ' check at the end divides by this sum.
        Const LoopMax As Integer = 2352
        Const LoopMaxCDG As Integer = 96
        ' CreateNew makes this throw if the image already exists, and the graphics file must
        ' already exist.
        fs = New FileStream(_BinFilename, System.IO.FileMode.CreateNew)
        fs2 = New FileStream(_GraphicsFilename, System.IO.FileMode.Open)
        bw = New BinaryWriter(fs)
        br = New BinaryReader(fs2)
        DataSize = CInt(fs.Length)
        TotalBytes = DataSize
        ReDim audioBlock(LoopMax)
        ReDim cdgBuffer(LoopMaxCDG)
        ReDim dataBuffer(DataSize)
        Dim CurrentTime As DateTime = Now
        ' Progress is measured in audio bytes: BytesDone grows by LoopMax per frame against the
        ' stream's decoded length, so graphics bytes never enter the percentage.
        TotalBytes = Bass.BASS_StreamGetLength(_StreamID)
        Do
            bytesRead = Bass.BASS_ChannelGetData(_StreamID, audioBlock(0), LoopMax)
            ' A short last read leaves silence, not the previous block's audio, after the bytes read.
            If bytesRead < LoopMax Then Array.Clear(audioBlock, Math.Max(bytesRead, 0), LoopMax - Math.Max(bytesRead, 0))
            ' The graphics file sets the end: once fewer than 96 bytes remain, the loop stops
            ' before writing, so the image never holds a partial frame and any audio past the
            ' graphics is dropped.
            cdgBuffer = br.ReadBytes(LoopMaxCDG)
            If cdgBuffer.Length < LoopMaxCDG Then Exit Do
            ' A full LoopMax bytes is always written, even after a short read, so every frame
            ' keeps its fixed size.
            For i = 0 To LoopMax - 1
                bw.Write(audioBlock(i))
            Next
            For i = 0 To cdgBuffer.Length - 1
                bw.Write(cdgBuffer(i))
            Next
            BytesDone += LoopMax
            nStatus = Percentage.PercentDone(BytesDone, TotalBytes)
            ST.Invoke(nStatus, _CancelFlag)
            If _CancelFlag Then Exit Do
            ' The loop also ends when the stream position reaches its length or when the last read
            ' came up short.
            If Bass.BASS_ChannelGetPosition(_StreamID) = Bass.BASS_StreamGetLength(_StreamID) Then Exit Do
            If bytesRead < LoopMax Then Exit Do
        Loop
        Bass.BASS_StreamFree(_StreamID)
        bw.Close()
        br.Close()
        fs.Close()
        fs2.Close()
        ' A cancelled image is removed and the sources kept, so the job can be run again.
        If _CancelFlag Then
            File.Delete(_BinFilename)
            Exit Sub
        End If
        ' The sources are deleted only when the image length divides evenly by 2448. With
        ' InvariantCulture the decimal separator is a dot, so 24480 bytes gives d = 10 and "10"
        ' passes, while 24481 gives 10.0004... and the sources stay.
        Dim d As Double = CDbl(FileLen(_BinFilename)) / CDbl(LoopMax + LoopMaxCDG)
        If InStr(d.ToString(System.Globalization.CultureInfo.InvariantCulture), ".") = 0 Then
            If _DeleteOldFiles Then
                ' Any failure while deleting is swallowed, and the image is kept either way.
                Try
                    If File.GetAttributes(filename) = FileAttributes.ReadOnly Then File.SetAttributes(filename, IO.FileAttributes.Normal)
                    If File.GetAttributes(_GraphicsFilename) = FileAttributes.ReadOnly Then File.SetAttributes(_GraphicsFilename, IO.FileAttributes.Normal)
                    File.Delete(filename)
                    File.Delete(_GraphicsFilename)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub
    Public Sub DoAction(ByVal formHandle As IntPtr)
        ' If BASS cannot start, nothing is written. Once BASS has started it is always freed, even
        ' when the audio file fails to load or the conversion throws.
        If Not StartBass(formHandle) Then Exit Sub
        Try
            ' The audio file path is passed as the file to delete once the image checks out.
            If LoadAudioFile() Then RenameToBIN(_AudioFilename, formHandle.ToInt32())
        Finally
            StopBass()
        End Try
    End Sub
#End Region
End Class
