' Splits an interleaved image back into a WAV audio file and a graphics file with the same base
' name. DoAction derives both names from the image path. Bin2Wav writes a 44-byte header through
' WriteWav, then copies the first 2352 bytes of each 2448-byte frame to the audio and the next 96
' to the graphics, reporting progress to the constructor's handler after every frame; bytes left
' after the frames go to the audio. On cancel the graphics output is deleted and the image kept;
' otherwise the image may be deleted. Bin2Raw does the same split without a header.
Imports System.IO

Public Class BinToWav
#Region "Code"
#Region "Global Variables"
    Private ST As ActionStatusHandler
    Private _CancelFlag As Boolean = False
    ''' <summary>
    ''' Header blocks are kept as fields and filled by WriteWav before each is written.
    ''' </summary>
    Dim wr As WAVEHEADER_RIFF
    Dim wf As WAVEFORMAT
    Dim wd As WAVEHEADER_data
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
    Private Sub Bin2Wav(ByVal BinFile As String, ByVal CDGFile As String, ByVal AudioFile As String)
        Dim StreamA As FileStream
        Dim StreamG As FileStream
        Dim StreamFinal As FileStream
        ' The image must exist and neither output may exist yet; CreateNew throws when an output
        ' is already there.
        StreamA = New FileStream(BinFile, FileMode.Open)
        StreamFinal = New FileStream(AudioFile, FileMode.CreateNew)
        StreamG = New FileStream(CDGFile, FileMode.CreateNew)
        Dim bw, bw2 As BinaryWriter
        Dim br As BinaryReader
        br = New BinaryReader(StreamA)
        bw = New BinaryWriter(StreamFinal)
        bw2 = New BinaryWriter(StreamG)

        Dim pos As Long
        Dim TotalSize As Long
        TotalSize = StreamA.Length

        Dim BytesDone As Long
        Const LoopMax As Integer = 2352
        Const LoopMaxCDG As Integer = 96
        Dim audioBlock() As Byte
        Dim cdgBlock() As Byte
        Dim a3() As Byte
        Dim TotalBytes As Long
        TotalBytes = StreamA.Length
        ReDim audioBlock(LoopMax)
        ReDim cdgBlock(LoopMaxCDG)
        ReDim a3(CInt(TotalSize))
        WriteWav(bw, br.BaseStream.Length)
        ' Runs TotalSize \ 2448 + 1 times: for a 24480-byte image pos goes from 0 to 24480 in
        ' eleven passes, and the last pass reads empty arrays because ReadBytes returns fewer
        ' bytes at the end of the stream.
        For pos = 0 To TotalSize Step (LoopMax + LoopMaxCDG)
            audioBlock = br.ReadBytes(LoopMax)
            cdgBlock = br.ReadBytes(LoopMaxCDG)
            bw.Write(audioBlock)
            bw2.Write(cdgBlock)
            BytesDone += CLng(LoopMax + LoopMaxCDG)
            ' Progress counts whole frames against the image length, so BytesDone includes
            ' graphics bytes too.
            ST.Invoke(Percentage.PercentDone(BytesDone, TotalBytes), _CancelFlag)
            If _CancelFlag Then Exit For
        Next
        ' What the blocks left unread goes to the audio, unless cancelled. The open streams'
        ' lengths count the buffered bytes; the WAV header's 44 are not from the image.
        If Not _CancelFlag And StreamG.Length + StreamFinal.Length - 44 <> TotalBytes Then
            ReDim audioBlock(CInt(TotalBytes - (StreamG.Length + StreamFinal.Length - 44)))
            audioBlock = br.ReadBytes(audioBlock.Length)
            bw.Write(audioBlock)
        End If
        br.Close()
        bw.Close()
        bw2.Close()
        StreamA.Close()
        StreamFinal.Close()
        StreamG.Close()
    End Sub
    ''' <summary>
    ''' Same split as Bin2Wav with no header, so the leftover check compares the two output lengths
    ''' directly with the image size.
    ''' </summary>
    Private Sub Bin2Raw(ByVal BinFile As String, ByVal CDGFile As String, ByVal AudioFile As String)
        Dim StreamA As FileStream
        Dim StreamG As FileStream
        Dim StreamF As FileStream
        StreamA = New FileStream(BinFile, FileMode.Open)
        StreamF = New FileStream(AudioFile, FileMode.CreateNew)
        StreamG = New FileStream(CDGFile, FileMode.CreateNew)
        Dim bw, bw2 As BinaryWriter
        Dim br As BinaryReader
        br = New BinaryReader(StreamA)
        bw = New BinaryWriter(StreamF)
        bw2 = New BinaryWriter(StreamG)

        Dim pos As Long
        Dim TotalSize As Long
        TotalSize = StreamA.Length

        Dim BytesDone As Long
        Const LoopMax As Integer = 2352
        Const LoopMaxCDG As Integer = 96
        Dim audioBlock() As Byte
        Dim cdgBlock() As Byte
        Dim a3() As Byte
        Dim TotalBytes As Long
        TotalBytes = StreamA.Length
        ReDim audioBlock(LoopMax)
        ReDim cdgBlock(LoopMaxCDG)
        ReDim a3(CInt(TotalSize))
        For pos = 0 To TotalSize Step (LoopMax + LoopMaxCDG)
            audioBlock = br.ReadBytes(LoopMax)
            cdgBlock = br.ReadBytes(LoopMaxCDG)
            bw.Write(audioBlock)
            bw2.Write(cdgBlock)
            BytesDone += CLng(LoopMax + LoopMaxCDG)
            ST.Invoke(Percentage.PercentDone(BytesDone, TotalBytes), _CancelFlag)
            If _CancelFlag Then Exit For
        Next
        If Not _CancelFlag And StreamG.Length + StreamF.Length <> TotalBytes Then
            ReDim audioBlock(CInt(TotalBytes - (StreamG.Length + StreamF.Length)))
            audioBlock = br.ReadBytes(audioBlock.Length)
            bw.Write(audioBlock)
        End If
        br.Close()
        bw.Close()
        bw2.Close()
        StreamA.Close()
        StreamF.Close()
        StreamG.Close()
    End Sub
    ''' <summary>
    ''' The field order matches the order in which WriteWav writes them: chunk id and size 16, then
    ''' the PCM format fields.
    ''' </summary>
    Private Structure WAVEFORMAT
        Public wfBlockType As Int32
        Public wfBlockSize As Int32
        Public wFormatTag As Int16
        Public nChannels As Int16
        Public nSamplesPerSec As Int32
        Public nAvgBytesPerSec As Int32
        Public nBlockAlign As Int16
        Public wBitsPerSample As Int16
    End Structure
    Private Structure WAVEHEADER_RIFF
        Public RIFF As Int32
        Public riffBlockSize As Int32
        Public riffBlockType As Int32
    End Structure
    Private Structure WAVEHEADER_data
        Public dataBlockType As Int32
        Public dataBlockSize As Int32
    End Structure
    ''' <summary>
    ''' The data size is the image length minus 96 bytes per 2448-byte frame. A 24480-byte image of
    ''' 10 frames gives 24480 - 960 = 23520 audio bytes, a data size of 23520 and a RIFF size of
    ''' 23520 + 36 = 23556. The VB / operator is floating-point and CInt rounds, so an image that is
    ''' not a whole number of frames gets a rounded size.
    ''' </summary>
    Private Sub WriteWav(ByRef BW As BinaryWriter, ByVal strm As Long)
        Dim size As Single

        size = CSng(strm - strm / 2448 * 96)

        ' PCM tag 1, stereo, 44100 Hz and 16 bits give nBlockAlign = 2 * 16 / 8 = 4 and
        ' nAvgBytesPerSec = 44100 * 4 = 176400.
        wf.wFormatTag = 1
        wf.nChannels = 2
        wf.nSamplesPerSec = 44100
        wf.wBitsPerSample = 16
        wf.nBlockAlign = CShort(wf.nChannels * wf.wBitsPerSample / 8)
        wf.nAvgBytesPerSec = wf.nSamplesPerSec * wf.nBlockAlign
        wf.wfBlockType = &H20746D66 ' "fmt "
        wf.wfBlockSize = 16
        wr.RIFF = &H46464952
        wr.riffBlockSize = CInt(size + 44 - 8)
        wr.riffBlockType = &H45564157 ' "WAVE"

        wd.dataBlockType = &H61746164 '("data")
        wd.dataBlockSize = CInt(size)

        ' BinaryWriter writes each integer little-endian, so the tags commented above appear in
        ' the file in reading order; the three blocks make 12 + 24 + 8 = 44 bytes.
        BW.Write(wr.RIFF)
        BW.Write(wr.riffBlockSize)
        BW.Write(wr.riffBlockType)
        BW.Write(wf.wfBlockType)
        BW.Write(wf.wfBlockSize)
        BW.Write(wf.wFormatTag)
        BW.Write(wf.nChannels)
        BW.Write(wf.nSamplesPerSec)
        BW.Write(wf.nAvgBytesPerSec)
        BW.Write(wf.nBlockAlign)
        BW.Write(wf.wBitsPerSample)
        BW.Write(wd.dataBlockType)
        BW.Write(wd.dataBlockSize)
    End Sub
    ''' <summary>
    ''' For C:\K\song.bin the outputs are C:\K\song.cdg and C:\K\song.wav; a separator is appended
    ''' only when the folder lacks one.
    ''' </summary>
    Public Sub DoAction()
        Dim strFolder As String
        strFolder = Path.GetDirectoryName(_BinFilename)
        Dim strName As String
        strName = Path.GetFileNameWithoutExtension(_BinFilename)
        If Not strFolder.EndsWith("\") Then strFolder += "\"
        _GraphicsFilename = strFolder & strName & ".cdg"
        _AudioFilename = strFolder & strName & ".wav"
        Bin2Wav(_BinFilename, _GraphicsFilename, _AudioFilename)
        ' A cancelled split keeps the image and removes the part of the .cdg written.
        If _CancelFlag Then
            File.Delete(_GraphicsFilename)
            Exit Sub
        End If
        ' The image is deleted only after an uncancelled split; attributes are reset first so a
        ' read-only image can go, and failures are ignored.
        If _DeleteOldFiles Then
            Try
                System.IO.File.SetAttributes(_BinFilename, IO.FileAttributes.Normal)
                System.IO.File.Delete(_BinFilename)
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region
End Class
