' Attaches BASS DSP effects to a playing stream: a compressor, and a 20-band parametric equalizer
' built from twenty separate PARAMEQ effects. Each class keeps its settings in fields, plus the
' stream ID and the effect handles returned by BASS_ChannelSetFX. Assigning StreamID detaches the
' effects from the previous stream, attaches new ones to the new stream, then pushes the stored
' settings. Setting a value stores it and calls Update, which sends parameters to BASS only while
' a nonzero stream ID is held. Values set before a stream is assigned are kept and sent when
' StreamID is set.
Imports Un4seen.BassLib21
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

<Serializable()> Public Class CompressorLimiter
    Private CompHandle As Integer
    ''' <summary>
    ''' Receives the BassBool result of each BASS call made in this class; every call overwrites the
    ''' previous result.
    ''' </summary>
    Private BB As Bass.BassBool
    Private Bass As New Bass
    ''' <summary>
    ''' Compressor settings are kept here so they can be sent again after StreamID installs a new
    ''' effect handle.
    ''' </summary>
    Private _Levels As New Bass.BASS_FXCOMPRESSOR
    Private _StreamID As Integer = 0
    ''' <summary>
    ''' Only assigning a whole value through this setter sends it to BASS. It applies at once if a
    ''' stream is attached; otherwise it waits until StreamID is set.
    ''' </summary>
    Public Property Levels() As Bass.BASS_FXCOMPRESSOR
        Get
            Return _Levels
        End Get
        Set(ByVal Value As Bass.BASS_FXCOMPRESSOR)
            _Levels = Value
            Update()
        End Set
    End Property
    Public Property StreamID() As Integer
        Get
            Return _StreamID
        End Get
        Set(ByVal Value As Integer)
            ' This runs before _StreamID changes, so the effect is detached from the stream it was
            ' added to. Setting the same ID skips this step and leaves the removal to
            ' InitCompressor.
            If Not Value = _StreamID Then QuitCompressor(_StreamID)
            _StreamID = Value

            ' Runs even when the value is unchanged, so a fresh effect handle is requested each
            ' time; InitCompressor removes the one it replaces.
            InitCompressor()
            Update()
        End Set
    End Property
    Public Sub InitCompressor()
        ' Priority 0 is lower than the equalizer's 1, and BASS runs higher-priority effects first,
        ' so on a shared stream the equalizer runs before the compressor. The effect this handle
        ' held is removed first, so a repeated call replaces it instead of adding a second one.
        QuitCompressor()
        CompHandle = Bass.BASS_ChannelSetFX(_StreamID, Bass.FXType.BASS_FX_COMPRESSOR, 0)
    End Sub
    Public Sub QuitCompressor()
        ' CompHandle keeps its value after the removal; only InitCompressor gives it a new handle.
        BB = Bass.BASS_ChannelRemoveFX(_StreamID, CompHandle)
    End Sub
    ''' <summary>
    ''' Detaches the current handle from an explicitly given stream, for when _StreamID no longer
    ''' names the stream the effect was added to.
    ''' </summary>
    Public Sub QuitCompressor(ByVal stream As Integer)
        BB = Bass.BASS_ChannelRemoveFX(stream, CompHandle)
    End Sub
    Public Sub Update()
        ' Comparing an Integer with Nothing compares it with 0. So no parameters are sent until a
        ' nonzero stream ID is assigned, and the StreamID setter calls Update again afterwards.
        If _StreamID = Nothing Then Exit Sub

        BB = Bass.BASS_FXSetParameters(CompHandle, _Levels)
    End Sub
End Class
<Serializable()> Public Class Equalizer
    ''' <summary>
    ''' Both arrays are used only from index 1 to 20, so indexes 0 and 21 stay 0. EQHandle(n) is the
    ''' BASS effect for band n, centred on Freq(n).
    ''' </summary>
    Private Freq(21), EQHandle(21) As Integer
    ''' <summary>
    ''' The loops use indexes 0 to 19, so Bands(i) describes band i+1, with centre Freq(i+1) and
    ''' handle EQHandle(i+1). Bands(20) is never created.
    ''' </summary>
    Private Bands(20) As Bass.BASS_FXPARAMEQ
    Private BB As Bass.BassBool
    Private Bass As New Bass
    ''' <summary>
    ''' All twenty bands share this value, so changing it sends every band again through Update.
    ''' </summary>
    Private _Bandwidth As Int16 = 18
    ''' <summary>
    ''' Per-band gains are passed to fGain as whole numbers. The default 0 leaves a band neither
    ''' boosted nor cut.
    ''' </summary>
    Private _Band01, _Band02, _Band03, _Band04, _Band05, _
            _Band06, _Band07, _Band08, _Band09, _Band10, _
            _Band11, _Band12, _Band13, _Band14, _Band15, _
            _Band16, _Band17, _Band18, _Band19, _Band20 As Int16
    Private _StreamID As Integer = 0
    Public Property Bandwidth() As Int16
        Get
            Return _Bandwidth
        End Get
        Set(ByVal Value As Int16)
            _Bandwidth = Value

            Update()
        End Set
    End Property
    Public Property Band01() As Int16
        Get
            Return _Band01
        End Get
        Set(ByVal Value As Int16)
            _Band01 = Value
            Update()
        End Set
    End Property
    Public Property Band02() As Int16
        Get
            Return _Band02
        End Get
        Set(ByVal Value As Int16)
            _Band02 = Value
            Update()
        End Set
    End Property
    Public Property Band03() As Int16
        Get
            Return _Band03
        End Get
        Set(ByVal Value As Int16)
            _Band03 = Value
            Update()
        End Set
    End Property
    Public Property Band04() As Int16
        Get
            Return _Band04
        End Get
        Set(ByVal Value As Int16)
            _Band04 = Value
            Update()
        End Set
    End Property
    Public Property Band05() As Int16
        Get
            Return _Band05
        End Get
        Set(ByVal Value As Int16)
            _Band05 = Value
            Update()
        End Set
    End Property
    Public Property Band06() As Int16
        Get
            Return _Band06
        End Get
        Set(ByVal Value As Int16)
            _Band06 = Value
            Update()
        End Set
    End Property
    Public Property Band07() As Int16
        Get
            Return _Band07
        End Get
        Set(ByVal Value As Int16)
            _Band07 = Value
            Update()
        End Set
    End Property
    Public Property Band08() As Int16
        Get
            Return _Band08
        End Get
        Set(ByVal Value As Int16)
            _Band08 = Value
            Update()
        End Set
    End Property
    Public Property Band09() As Int16
        Get
            Return _Band09
        End Get
        Set(ByVal Value As Int16)
            _Band09 = Value
            Update()
        End Set
    End Property
    Public Property Band10() As Int16
        Get
            Return _Band10
        End Get
        Set(ByVal Value As Int16)
            _Band10 = Value
            Update()
        End Set
    End Property
    Public Property Band11() As Int16
        Get
            Return _Band11
        End Get
        Set(ByVal Value As Int16)
            _Band11 = Value
            Update()
        End Set
    End Property
    Public Property Band12() As Int16
        Get
            Return _Band12
        End Get
        Set(ByVal Value As Int16)
            _Band12 = Value
            Update()
        End Set
    End Property
    Public Property Band13() As Int16
        Get
            Return _Band13
        End Get
        Set(ByVal Value As Int16)
            _Band13 = Value
            Update()
        End Set
    End Property
    Public Property Band14() As Int16
        Get
            Return _Band14
        End Get
        Set(ByVal Value As Int16)
            _Band14 = Value
            Update()
        End Set
    End Property
    Public Property Band15() As Int16
        Get
            Return _Band15
        End Get
        Set(ByVal Value As Int16)
            _Band15 = Value
            Update()
        End Set
    End Property
    Public Property Band16() As Int16
        Get
            Return _Band16
        End Get
        Set(ByVal Value As Int16)
            _Band16 = Value
            Update()
        End Set
    End Property
    Public Property Band17() As Int16
        Get
            Return _Band17
        End Get
        Set(ByVal Value As Int16)
            _Band17 = Value
            Update()
        End Set
    End Property
    Public Property Band18() As Int16
        Get
            Return _Band18
        End Get
        Set(ByVal Value As Int16)
            _Band18 = Value
            Update()
        End Set
    End Property
    Public Property Band19() As Int16
        Get
            Return _Band19
        End Get
        Set(ByVal Value As Int16)
            _Band19 = Value
            Update()
        End Set
    End Property
    Public Property Band20() As Int16
        Get
            Return _Band20
        End Get
        Set(ByVal Value As Int16)
            _Band20 = Value
            Update()
        End Set
    End Property
    Public Property StreamID() As Integer
        Get
            Return _StreamID
        End Get
        Set(ByVal Value As Integer)
            ' QuitEqualizer runs before _StreamID changes, so the parameterless form still removes
            ' the twenty effects from the old stream.
            If Not Value = _StreamID Then QuitEqualizer()
            _StreamID = Value

            InitEqualizer()
            Update()
        End Set
    End Property
    ''' <summary>
    ''' The centre frequencies rise by about the square root of two per band, so every second band
    ''' is an octave higher: 20, 40, 80, 160, 320 and 640 Hz, then rounded values such as 1300 for
    ''' 1280.
    ''' </summary>
    Public Sub New()
        Freq(1) = 20
        Freq(2) = 28
        Freq(3) = 40
        Freq(4) = 56
        Freq(5) = 80
        Freq(6) = 113
        Freq(7) = 160
        Freq(8) = 225
        Freq(9) = 320
        Freq(10) = 450
        Freq(11) = 640
        Freq(12) = 900
        Freq(13) = 1300
        Freq(14) = 1800
        Freq(15) = 2500
        Freq(16) = 3600
        Freq(17) = 5100
        Freq(18) = 7200
        Freq(19) = 10000
        Freq(20) = 15000

        ' Creates every Bands entry that Update later changes in place. Without these entries,
        ' Update would reach into Nothing.
        For i As Integer = 0 To 19
            Bands(i) = New Bass.BASS_FXPARAMEQ
            With Bands(i)
                .fBandwidth = _Bandwidth
                .fCenter = Freq(i + 1)
                .fGain = 0.0!
            End With
        Next
    End Sub
    Public Sub Update()
        If _StreamID = Nothing Then Exit Sub

        ' Bandwidth and centre are written again on each call, so a Bandwidth change reaches every
        ' band. Gain is zeroed here and then set from the band's field below.
        For i As Integer = 0 To 19
            With Bands(i)
                .fBandwidth = _Bandwidth
                .fCenter = Freq(i + 1)
                .fGain = 0.0!
            End With
        Next

        ' Each step sends one band to its own effect. For example, Band05 = 6 sets Bands(4).fGain
        ' to 6.0 and sends it with EQHandle(5), the 80 Hz band. Changing a single band still sends
        ' all twenty.
        Bands(0).fGain = _Band01
        BB = Bass.BASS_FXSetParameters(EQHandle(1), Bands(0))
        Bands(1).fGain = _Band02
        BB = Bass.BASS_FXSetParameters(EQHandle(2), Bands(1))
        Bands(2).fGain = _Band03
        BB = Bass.BASS_FXSetParameters(EQHandle(3), Bands(2))
        Bands(3).fGain = _Band04
        BB = Bass.BASS_FXSetParameters(EQHandle(4), Bands(3))
        Bands(4).fGain = _Band05
        BB = Bass.BASS_FXSetParameters(EQHandle(5), Bands(4))
        Bands(5).fGain = _Band06
        BB = Bass.BASS_FXSetParameters(EQHandle(6), Bands(5))
        Bands(6).fGain = _Band07
        BB = Bass.BASS_FXSetParameters(EQHandle(7), Bands(6))
        Bands(7).fGain = _Band08
        BB = Bass.BASS_FXSetParameters(EQHandle(8), Bands(7))
        Bands(8).fGain = _Band09
        BB = Bass.BASS_FXSetParameters(EQHandle(9), Bands(8))
        Bands(9).fGain = _Band10
        BB = Bass.BASS_FXSetParameters(EQHandle(10), Bands(9))
        Bands(10).fGain = _Band11
        BB = Bass.BASS_FXSetParameters(EQHandle(11), Bands(10))
        Bands(11).fGain = _Band12
        BB = Bass.BASS_FXSetParameters(EQHandle(12), Bands(11))
        Bands(12).fGain = _Band13
        BB = Bass.BASS_FXSetParameters(EQHandle(13), Bands(12))
        Bands(13).fGain = _Band14
        BB = Bass.BASS_FXSetParameters(EQHandle(14), Bands(13))
        Bands(14).fGain = _Band15
        BB = Bass.BASS_FXSetParameters(EQHandle(15), Bands(14))
        Bands(15).fGain = _Band16
        BB = Bass.BASS_FXSetParameters(EQHandle(16), Bands(15))
        Bands(16).fGain = _Band17
        BB = Bass.BASS_FXSetParameters(EQHandle(17), Bands(16))
        Bands(17).fGain = _Band18
        BB = Bass.BASS_FXSetParameters(EQHandle(18), Bands(17))
        Bands(18).fGain = _Band19
        BB = Bass.BASS_FXSetParameters(EQHandle(19), Bands(18))
        Bands(19).fGain = _Band20
        BB = Bass.BASS_FXSetParameters(EQHandle(20), Bands(19))
    End Sub

    Public Sub InitEqualizer()
        ' The effects these handles held are removed first, so a repeated call replaces them
        ' instead of stacking a second set.
        QuitEqualizer()
        ' Creates twenty separate PARAMEQ effects, one per band and all at priority 1, and stores
        ' their handles in EQHandle(1) through EQHandle(20) in band order.
        For i As Integer = 1 To 20
            EQHandle(i) = Bass.BASS_ChannelSetFX(_StreamID, Bass.FXType.BASS_FX_PARAMEQ, 1)
        Next
    End Sub
    Public Sub QuitEqualizer()
        For i As Integer = 1 To 20
            ' An Integer used as an If condition is true when it is nonzero. So slots holding 0,
            ' because they were never set or because BASS_ChannelSetFX returned 0, are skipped.
            If EQHandle(i) Then BB = Bass.BASS_ChannelRemoveFX(_StreamID, EQHandle(i))
        Next
    End Sub
    ''' <summary>
    ''' Does the same removal as the parameterless QuitEqualizer, but against an explicitly given
    ''' stream instead of _StreamID.
    ''' </summary>
    Public Sub QuitEqualizer(ByVal stream As Integer)
        For i As Integer = 1 To 20
            If EQHandle(i) Then BB = Bass.BASS_ChannelRemoveFX(stream, EQHandle(i))
        Next
    End Sub
End Class
