' Rips one audio CD track into a .bin file under an output folder and a disc subfolder, reading in
' chunks sized for a 2352-byte CD sector plus 96 subchannel bytes. CDGToBin starts BASS and builds
' the output path from OutputFolder, DiscNumber and the track number in the .cda name. It then
' hands off to RipCDTrack and finally stops and frees BASS. RipCDTrack updates the shared byte and
' time counters, which CalcTime turns into a rate and a remaining time, and it reports percent and
' a speed string through the handler given to the constructor.
Imports Un4seen
Imports System.IO
Imports Un4seen.BassLib21
Imports System.Windows.Forms

Public Class CDGRip
    ''' <summary>
    ''' Called after each chunk. cancelFlag is ByRef so the handler can set it to True to stop the
    ''' rip, and speed is a string such as "5x".
    ''' </summary>
    Public Delegate Sub ActionStatusHandler(ByVal filePercent As Integer, ByRef cancelFlag As Boolean, ByVal speed As String)
    Private ST As ActionStatusHandler
    ''' <summary>
    ''' Passed to the handler by reference. RipCDTrack checks it after each chunk has been written.
    ''' </summary>
    Private _CancelFlag As Boolean = False
    Private StartTime As Integer = 0
    Private sTime As Integer = 0

    Private Bass As New Bass
    Private BB As BassLib21.Bass.BassBool
    Private BassCD As New BassLib21.BassCD

    Private _DriveNumber As Integer
    Private _TrackNumber As Integer
    Private _OutputFile As String
    ''' <summary>
    ''' Chunk buffer, reallocated for every read in RipCDTrack.
    ''' </summary>
    Private MusicTemp() As Byte
    Private _DiscNumber As String
    Private _OutputFolder As String

    ''' <summary>
    ''' Derives the rate and the remaining time from m_sStartTime, m_RippedBytes and m_TotalBytes,
    ''' which RipCDTrack sets first. Example: 1,411,200 bytes after 2 seconds gives 705,600 bytes
    ''' per second, and with 3,528,000 total the remaining 2,116,800 bytes give 3 seconds.
    ''' </summary>
    Private Sub CalcTime()
        m_sElapsedSeconds = CInt(DateDiff(DateInterval.Second, m_sStartTime, Now))
        ' During the first second the elapsed time is 0, so both values are set to 0 rather than
        ' dividing by it.
        If m_sElapsedSeconds = 0 Then
            m_BytesPerSecond = 0
            m_sRemainSeconds = 0
        Else
            m_BytesPerSecond = CInt(m_RippedBytes / m_sElapsedSeconds)
            m_sRemainSeconds = CInt((m_TotalBytes - m_RippedBytes) / m_BytesPerSecond)
        End If
    End Sub

    Private Sub RipCDTrack(ByVal cdaFilename As String, ByVal formHandle As Integer)
        Const DO_READ As Integer = &H220000
        Const CDA_DATA_BUFFER As Integer = 2352
        Const SUB_CHANNEL_CDG As Integer = 96
        ' 2352 + 96 = 2448 bytes are requested per read.
        Const CDA_TOTAL_BUFFER As Integer = CDA_DATA_BUFFER + SUB_CHANNEL_CDG
        Dim musicOutput As New FileStream(_OutputFile, FileMode.Create, FileAccess.Write)
        Dim musicOutStream As New BinaryWriter(musicOutput)
        Dim handleCDStream As Integer = BassCD.BASS_CD_StreamCreateFile(cdaFilename, DO_READ)
        Dim TrackLen As Long = 0
        Dim BytesRead As Long = 0
        Dim speed As String = ""
        Dim Length As Integer
        Dim i As Integer
        Dim speedFactor As Short

        ' The output is closed even when the rip throws, so the part-made file is not held.
        Try
            ' A nonzero BASS error code right after the stream is created stops the rip before
            ' anything is read. The message carries the code, its description and the track.
            If Bass.BASS_ErrorGetCode() <> 0 Then
                Throw New Exception("Error: " & Bass.BASS_ErrorGetCode().ToString & " " & Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)).ToString & vbCrLf & "Track " & _TrackNumber.ToString)
            End If

            TrackLen = Bass.BASS_StreamGetLength(handleCDStream)
            BytesRead = 0
            sStartTime = Now
            ' Sets the total that CalcTime uses for the remaining time.
            TotalBytes = TrackLen
            While Bass.BASS_ChannelIsActive(handleCDStream) = Bass.BASS_ACTIVE_PLAYING
                ' ReDim with upper bound 2448 gives 2449 elements, one more than each read asks
                ' for.
                ReDim MusicTemp(CDA_TOTAL_BUFFER)
                ' Returns the byte count actually read, which may be less than requested, and only
                ' that many bytes are written below.
                Length = Bass.BASS_ChannelGetData(handleCDStream, MusicTemp(0), CDA_TOTAL_BUFFER)
                If Length = -1 Then
                    Throw New Exception(Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)).ToString & vbCrLf & "Track " & _TrackNumber.ToString)
                End If
                For i = 0 To Length - 1
                    musicOutStream.Write(MusicTemp(i))
                Next
                ' The stream position after the read, not a running sum, drives the progress
                ' counters.
                BytesRead = Bass.BASS_ChannelGetPosition(handleCDStream)
                m_RippedBytes = BytesRead
                ' A cancel set by the handler in the previous callback is seen here, after this
                ' chunk is written, so the file keeps what was read and no further callback is
                ' made.
                If _CancelFlag Then
                    Exit While
                End If
                CalcTime()

                ' Divides bytes per second by 1000 and then by 150, and CShort rounds at each
                ' step: 705,600 gives 705.6, rounded to 706, then 706 / 150 = 4.71, rounded to 5,
                ' so the speed is "5x".
                speedFactor = CShort(CShort(m_BytesPerSecond / 1000) / 150)
                speed = speedFactor.ToString & "x"
                ST(Percentage.PercentDone(BytesRead, TrackLen), _CancelFlag, speed)
            End While
            Bass.BASS_StreamFree(0)
            Bass.BASS_StreamFree(handleCDStream)
            musicOutStream.Flush()
        Finally
            musicOutStream.Close()
            musicOutput.Close()
        End Try
    End Sub

    Public Property DiscNumber() As String
        Get
            Return _DiscNumber
        End Get
        Set(ByVal Value As String)
            _DiscNumber = Value
        End Set
    End Property

    Public Property OutputFolder() As String
        Get
            Return _OutputFolder
        End Get
        Set(ByVal Value As String)
            _OutputFolder = Value
        End Set
    End Property
#Region " Public Properties and Variables "
    ''' <summary>
    ''' Progress state shared by RipCDTrack and CalcTime, which callers can also read through these
    ''' properties.
    ''' </summary>
    Dim m_sStartTime As DateTime
    Public Property sStartTime() As DateTime
        Get
            Return m_sStartTime
        End Get
        Set(ByVal Value As DateTime)
            m_sStartTime = Value
        End Set
    End Property

    Dim m_sElapsedSeconds As Integer
    Public Property sElapsedSeconds() As Integer
        Get
            Return m_sElapsedSeconds
        End Get
        Set(ByVal Value As Integer)
            m_sElapsedSeconds = Value
        End Set
    End Property

    Dim m_sRemainSeconds As Integer
    Public Property sRemainSeconds() As Integer
        Get
            Return m_sRemainSeconds
        End Get
        Set(ByVal Value As Integer)
            m_sRemainSeconds = Value
        End Set
    End Property

    Dim m_RippedBytes As Long
    Public Property RippedBytes() As Long
        Get
            Return m_RippedBytes
        End Get
        Set(ByVal Value As Long)
            m_RippedBytes = Value
        End Set
    End Property

    Dim m_TotalBytes As Long
    Public Property TotalBytes() As Long
        Get
            Return m_TotalBytes
        End Get
        Set(ByVal Value As Long)
            m_TotalBytes = Value
        End Set
    End Property

    Dim m_BytesPerSecond As Long
    Public Property BytesPerSecond() As Long
        Get
            Return m_BytesPerSecond
        End Get
        Set(ByVal Value As Long)
            m_BytesPerSecond = Value
        End Set
    End Property
#End Region

    Public Sub New(ByVal eventProc As ActionStatusHandler)
        ST = eventProc
    End Sub

    ''' <summary>
    ''' Does nothing for an empty filename. BASS failures at start and end only show a message box,
    ''' and the method carries on.
    ''' </summary>
    Public Sub CDGToBin(ByVal cdaFilename As String, ByVal formHandle As Integer)
        Dim cdFile As ZenviMex.AppBlocks.WindowsForms.File
        Dim outputPath As String

        If cdaFilename = "" Then
            Exit Sub
        End If

        BB = Bass.BASS_Init(0, 44100, 0, formHandle, 0)
        If BB = 0 Then
            MsgBox(Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If
        BB = Bass.BASS_Start()
        If BB = 0 Then
            MsgBox(Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If

        cdFile = New ZenviMex.AppBlocks.WindowsForms.File

        ' The disc folder name is appended directly to this result, and each folder is created if
        ' it is missing.
        outputPath = cdFile.FixPath(_OutputFolder)
        If Not Directory.Exists(outputPath) Then
            Directory.CreateDirectory(outputPath)
        End If

        'Determine track and disc numbers
        outputPath = outputPath & _DiscNumber & "\"
        If Not Directory.Exists(outputPath) Then
            Directory.CreateDirectory(outputPath)
        End If

        ' Takes the two characters just before the last four: for "D:\Track07.cda" that is "07",
        ' giving track 7. A name without digits there throws on CInt.
        _TrackNumber = CInt(cdaFilename.Substring(cdaFilename.Length() - 6, 2))

        ' Pads one-digit tracks: disc "A12" with track 7 gives "A12-07.bin", and track 12 gives
        ' "A12-12.bin".
        If _TrackNumber < 10 Then
            outputPath = outputPath & _DiscNumber & "-0" & _TrackNumber.ToString & ".bin"
        Else
            outputPath = outputPath & _DiscNumber & "-" & _TrackNumber.ToString & ".bin"
        End If

        ' RipCDTrack writes to this field, so it must be set before that call.
        _OutputFile = outputPath
        RipCDTrack(cdaFilename, formHandle)

        BB = Bass.BASS_Stop()
        If BB = 0 Then
            MsgBox(Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If
        BB = Bass.BASS_Free()
        If BB = 0 Then
            MsgBox(Bass.BASS_GetErrorDescription(CType(Bass.BASS_ErrorGetCode(), Bass.Bass_ErrorCodes)))
        End If
    End Sub

End Class
