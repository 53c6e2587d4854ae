' Reads and writes the level of one audio mixer line through the winmm mixer API. The line is
' chosen by component type (speakers by default) on the mixer device numbered MixerID. Reading
' Volume, or setting ComponentType, runs GetVolume: it opens the device, has GetVolumeControl look
' up the line, then that line's volume control, then the control's current value, and copies the
' line names and the control's range into the class fields. Setting Volume runs SetVolume, which
' repeats that lookup, clamps the request to the control's range, writes it with SetVolumeControl
' and reads it back to check it. The level itself is never cached, so every Volume read or write
' queries the driver again, while Name, ShortName, Maximum and Minimum keep whatever the last
' lookup stored.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

#Region "MixerLinessBasic (For getting & setting Volume)"

''' <summary>
''' An instance carries only the selection (MixerID, ComponentType) and the results of the last
''' lookup. GetVolume and SetVolume each call mixerOpen on device _MixerID and call mixerClose
''' before returning normally, so no mixer handle is kept between calls.
''' </summary>
Public Class MixerLine

    ''' <summary>
    ''' Zero is the success status of winmm mixer calls, and every result check in this class
    ''' compares against it.
    ''' </summary>
    Private Const MMSYSERR_NOERROR As Integer = 0&
    ''' <summary>
    ''' These lengths are the SizeConst of the fixed-length name strings below, so changing one
    ''' shifts every later field of MIXERCAPS, MIXERCONTROL or MIXERLINE away from the layout winmm
    ''' writes.
    ''' </summary>
    Private Const MAXPNAMELEN As Integer = 32
    Private Const MIXER_LONG_NAME_CHARS As Integer = 64
    Private Const MIXER_SHORT_NAME_CHARS As Integer = 16
    ''' <summary>
    ''' Flag values for the fdw* arguments. COMPONENTTYPE (3) makes mixerGetLineInfoA find a line by
    ''' dwComponentType, and ONEBYTYPE (2) makes mixerGetLineControlsA return one control by its
    ''' type. None of them sets a MIXER_OBJECTF bit, so winmm reads the first argument of each call
    ''' as a mixer device identifier.
    ''' </summary>
    Private Const MIXER_GETCONTROLDETAILSF_VALUE As Integer = &H0
    Private Const MIXER_GETLINECONTROLSF_ONEBYTYPE As Integer = &H2
    Private Const MIXER_GETLINEINFOF_COMPONENTTYPE As Integer = &H3
    Private Const MIXER_SETCONTROLDETAILSF_VALUE As Integer = &H0
    Private Const MIXER_GETLINECONTROLSF_ALL As Integer = &H0

    ''' <summary>
    ''' Destination component types run from 0 through 8, counted from DST_FIRST; for example
    ''' DST_SPEAKERS = 0 + 4 = 4, which is the default line of this class.
    ''' </summary>
    Private Const MIXERLINE_COMPONENTTYPE_DST_FIRST As Integer = &H0&
    Private Const MIXERLINE_COMPONENTTYPE_DST_UNDEFINED As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 0)
    Private Const MIXERLINE_COMPONENTTYPE_DST_DIGITAL As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 1)
    Private Const MIXERLINE_COMPONENTTYPE_DST_LINE As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 2)
    Private Const MIXERLINE_COMPONENTTYPE_DST_MONITOR As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 3)
    Private Const MIXERLINE_COMPONENTTYPE_DST_SPEAKERS As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 4)
    Private Const MIXERLINE_COMPONENTTYPE_DST_HEADPHONES As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 5)
    Private Const MIXERLINE_COMPONENTTYPE_DST_TELEPHONE As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 6)
    Private Const MIXERLINE_COMPONENTTYPE_DST_WAVEIN As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 7)
    Private Const MIXERLINE_COMPONENTTYPE_DST_VOICEIN As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 8)
    Private Const MIXERLINE_COMPONENTTYPE_DST_LAST As Integer = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 8)

    ''' <summary>
    ''' Source component types start at &amp;H1000, so SRC_MICROPHONE = &amp;H1000 + 3 = &amp;H1003,
    ''' and sources can never equal a destination code in the range 0 to 8.
    ''' </summary>
    Private Const MIXERLINE_COMPONENTTYPE_SRC_FIRST As Integer = &H1000&
    Private Const MIXERLINE_COMPONENTTYPE_SRC_UNDEFINED As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 0)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_DIGITAL As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 1)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_LINE As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 2)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 3)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 4)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 5)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_TELEPHONE As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 6)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_PCSPEAKER As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 7)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 8)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_AUXILIARY As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 9)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_ANALOG As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 10)
    Private Const MIXERLINE_COMPONENTTYPE_SRC_LAST As Integer = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 10)


    ''' <summary>
    ''' defCompDst and defCompSrc repeat the same codes as private enums; the public
    ''' defComponentType below is the type callers pass.
    ''' </summary>
    Private Enum defCompDst As Integer
        MIXERLINE_COMPONENTTYPE_DST_FIRST = &H0&
        MIXERLINE_COMPONENTTYPE_DST_UNDEFINED = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 0)
        MIXERLINE_COMPONENTTYPE_DST_DIGITAL = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 1)
        MIXERLINE_COMPONENTTYPE_DST_LINE = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 2)
        MIXERLINE_COMPONENTTYPE_DST_MONITOR = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 3)
        MIXERLINE_COMPONENTTYPE_DST_SPEAKERS = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 4)
        MIXERLINE_COMPONENTTYPE_DST_HEADPHONES = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 5)
        MIXERLINE_COMPONENTTYPE_DST_TELEPHONE = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 6)
        MIXERLINE_COMPONENTTYPE_DST_WAVEIN = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 7)
        MIXERLINE_COMPONENTTYPE_DST_VOICEIN = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 8)
        MIXERLINE_COMPONENTTYPE_DST_LAST = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 8)
    End Enum

    Private Enum defCompSrc As Integer
        MIXERLINE_COMPONENTTYPE_SRC_FIRST = &H1000&
        MIXERLINE_COMPONENTTYPE_SRC_UNDEFINED = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 0)
        MIXERLINE_COMPONENTTYPE_SRC_DIGITAL = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 1)
        MIXERLINE_COMPONENTTYPE_SRC_LINE = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 2)
        MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 3)
        MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 4)
        MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 5)
        MIXERLINE_COMPONENTTYPE_SRC_TELEPHONE = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 6)
        MIXERLINE_COMPONENTTYPE_SRC_PCSPEAKER = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 7)
        MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 8)
        MIXERLINE_COMPONENTTYPE_SRC_AUXILIARY = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 9)
        MIXERLINE_COMPONENTTYPE_SRC_ANALOG = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 10)
        MIXERLINE_COMPONENTTYPE_SRC_LAST = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 10)
    End Enum

    ''' <summary>
    ''' Public choice of line for ComponentType. It lists only the concrete types and leaves out the
    ''' UNDEFINED, FIRST and LAST markers. Its values come from the private constants, so each
    ''' member equals the dwComponentType code winmm matches.
    ''' </summary>
    Public Enum defComponentType As Integer
        MIXERLINE_COMPONENTTYPE_SRC_DIGITAL = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 1)
        MIXERLINE_COMPONENTTYPE_SRC_LINE = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 2)
        MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 3)
        MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 4)
        MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 5)
        MIXERLINE_COMPONENTTYPE_SRC_TELEPHONE = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 6)
        MIXERLINE_COMPONENTTYPE_SRC_PCSPEAKER = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 7)
        MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 8)
        MIXERLINE_COMPONENTTYPE_SRC_AUXILIARY = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 9)
        MIXERLINE_COMPONENTTYPE_SRC_ANALOG = (MIXERLINE_COMPONENTTYPE_SRC_FIRST + 10)

        MIXERLINE_COMPONENTTYPE_DST_DIGITAL = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 1)
        MIXERLINE_COMPONENTTYPE_DST_LINE = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 2)
        MIXERLINE_COMPONENTTYPE_DST_MONITOR = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 3)
        MIXERLINE_COMPONENTTYPE_DST_SPEAKERS = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 4)
        MIXERLINE_COMPONENTTYPE_DST_HEADPHONES = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 5)
        MIXERLINE_COMPONENTTYPE_DST_TELEPHONE = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 6)
        MIXERLINE_COMPONENTTYPE_DST_WAVEIN = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 7)
        MIXERLINE_COMPONENTTYPE_DST_VOICEIN = (MIXERLINE_COMPONENTTYPE_DST_FIRST + 8)

    End Enum

    ''' <summary>
    ''' A control-type code packs the class into the top four bits, the subclass into the next four,
    ''' the units into the next eight and a per-type index into the low sixteen bits; And with the
    ''' matching mask isolates each part.
    ''' </summary>
    Private Const MIXERCONTROL_CT_CLASS_MASK As Integer = &HF0000000
    Private Const MIXERCONTROL_CT_CLASS_CUSTOM As Integer = &H0
    Private Const MIXERCONTROL_CT_CLASS_METER As Integer = &H10000000
    Private Const MIXERCONTROL_CT_CLASS_SWITCH As Integer = &H20000000
    Private Const MIXERCONTROL_CT_CLASS_NUMBER As Integer = &H30000000
    Private Const MIXERCONTROL_CT_CLASS_SLIDER As Integer = &H40000000
    Private Const MIXERCONTROL_CT_CLASS_FADER As Integer = &H50000000
    Private Const MIXERCONTROL_CT_CLASS_TIME As Integer = &H60000000
    Private Const MIXERCONTROL_CT_CLASS_LIST As Integer = &H70000000

    '// Control Type SubClasses

    Private Const MIXERCONTROL_CT_SUBCLASS_MASK As Integer = &HF000000
    ''' <summary>
    ''' Subclass values overlap between classes: &amp;H1000000 is BUTTON, MILLISECS and MULTIPLE
    ''' alike. A subclass therefore has meaning only together with the class bits.
    ''' </summary>
    Private Const MIXERCONTROL_CT_SC_SWITCH_BOOLEAN As Integer = &H0&
    Private Const MIXERCONTROL_CT_SC_SWITCH_BUTTON As Integer = &H1000000
    Private Const MIXERCONTROL_CT_SC_METER_POLLED As Integer = &H0&
    Private Const MIXERCONTROL_CT_SC_TIME_MICROSECS As Integer = &H0&
    Private Const MIXERCONTROL_CT_SC_TIME_MILLISECS As Integer = &H1000000
    Private Const MIXERCONTROL_CT_SC_LIST_SINGLE As Integer = &H0&
    Private Const MIXERCONTROL_CT_SC_LIST_MULTIPLE As Integer = &H1000000


    '// Control Type Units

    Private Const MIXERCONTROL_CT_UNITS_MASK As Integer = &HFF0000
    ''' <summary>
    ''' Units occupy bits 16 to 23; UNSIGNED (&amp;H30000) is the units part of the fader and volume
    ''' codes.
    ''' </summary>
    Private Const MIXERCONTROL_CT_UNITS_CUSTOM As Integer = &H0
    Private Const MIXERCONTROL_CT_UNITS_BOOLEAN As Integer = &H10000
    Private Const MIXERCONTROL_CT_UNITS_SIGNED As Integer = &H20000
    Private Const MIXERCONTROL_CT_UNITS_UNSIGNED As Integer = &H30000
    Private Const MIXERCONTROL_CT_UNITS_DECIBELS As Integer = &H40000
    Private Const MIXERCONTROL_CT_UNITS_PERCENT As Integer = &H50000

    '// Common Control Types

    Private Const MIXERCONTROL_CONTROLTYPE_CUSTOM As Integer = (MIXERCONTROL_CT_CLASS_CUSTOM Or MIXERCONTROL_CT_UNITS_CUSTOM)
    Private Const MIXERCONTROL_CONTROLTYPE_BOOLEANMETER As Integer = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_SIGNEDMETER As Integer = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_SIGNED)
    Private Const MIXERCONTROL_CONTROLTYPE_PEAKMETER As Integer = (MIXERCONTROL_CONTROLTYPE_SIGNEDMETER + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_UNSIGNEDMETER As Integer = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_UNSIGNED)
    ''' <summary>
    ''' Worked example: BOOLEAN = &amp;H20000000 Or 0 Or &amp;H10000 = &amp;H20010000, so MUTE, the
    ''' third index, is &amp;H20010002.
    ''' </summary>
    Private Const MIXERCONTROL_CONTROLTYPE_BOOLEAN As Integer = (MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_SC_SWITCH_BOOLEAN Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_ONOFF As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_MUTE As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 2)
    Private Const MIXERCONTROL_CONTROLTYPE_MONO As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 3)
    Private Const MIXERCONTROL_CONTROLTYPE_LOUDNESS As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 4)
    Private Const MIXERCONTROL_CONTROLTYPE_STEREOENH As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 5)
    Private Const MIXERCONTROL_CONTROLTYPE_BUTTON As Integer = (MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_SC_SWITCH_BUTTON Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_DECIBELS As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_DECIBELS)
    Private Const MIXERCONTROL_CONTROLTYPE_SIGNED As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_SIGNED)
    Private Const MIXERCONTROL_CONTROLTYPE_UNSIGNED As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_UNSIGNED)
    Private Const MIXERCONTROL_CONTROLTYPE_PERCENT As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_PERCENT)
    Private Const MIXERCONTROL_CONTROLTYPE_SLIDER As Integer = (MIXERCONTROL_CT_CLASS_SLIDER Or MIXERCONTROL_CT_UNITS_SIGNED)
    Private Const MIXERCONTROL_CONTROLTYPE_PAN As Integer = (MIXERCONTROL_CONTROLTYPE_SLIDER + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_QSOUNDPAN As Integer = (MIXERCONTROL_CONTROLTYPE_SLIDER + 2)
    Private Const MIXERCONTROL_CONTROLTYPE_FADER As Integer = (MIXERCONTROL_CT_CLASS_FADER Or MIXERCONTROL_CT_UNITS_UNSIGNED)
    ''' <summary>
    ''' VOLUME = FADER + 1 = (&amp;H50000000 Or &amp;H30000) + 1 = &amp;H50030001; this is the type
    ''' GetVolume and SetVolume ask for.
    ''' </summary>
    Private Const MIXERCONTROL_CONTROLTYPE_VOLUME As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_BASS As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 2)
    Private Const MIXERCONTROL_CONTROLTYPE_TREBLE As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 3)
    Private Const MIXERCONTROL_CONTROLTYPE_EQUALIZER As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 4)
    Private Const MIXERCONTROL_CONTROLTYPE_SINGLESELECT As Integer = (MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_SC_LIST_SINGLE Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_MUX As Integer = (MIXERCONTROL_CONTROLTYPE_SINGLESELECT + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT As Integer = (MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_SC_LIST_MULTIPLE Or MIXERCONTROL_CT_UNITS_BOOLEAN)
    Private Const MIXERCONTROL_CONTROLTYPE_MIXER As Integer = (MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT + 1)
    Private Const MIXERCONTROL_CONTROLTYPE_MICROTIME As Integer = (MIXERCONTROL_CT_CLASS_TIME Or MIXERCONTROL_CT_SC_TIME_MICROSECS Or MIXERCONTROL_CT_UNITS_UNSIGNED)
    Private Const MIXERCONTROL_CONTROLTYPE_MILLITIME As Integer = (MIXERCONTROL_CT_CLASS_TIME Or MIXERCONTROL_CT_SC_TIME_MILLISECS Or MIXERCONTROL_CT_UNITS_UNSIGNED)

    ''' <summary>
    ''' Enum copy of the control-type codes, so GetVolumeControl's ctrlType parameter is typed;
    ''' GetVolume and SetVolume pass only MIXERCONTROL_CONTROLTYPE_VOLUME.
    ''' </summary>
    Private Enum defControlType As Integer

        MIXERCONTROL_CONTROLTYPE_CUSTOM = (MIXERCONTROL_CT_CLASS_CUSTOM Or MIXERCONTROL_CT_UNITS_CUSTOM)
        MIXERCONTROL_CONTROLTYPE_BOOLEANMETER = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_BOOLEAN)
        MIXERCONTROL_CONTROLTYPE_SIGNEDMETER = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_SIGNED)
        MIXERCONTROL_CONTROLTYPE_PEAKMETER = (MIXERCONTROL_CONTROLTYPE_SIGNEDMETER + 1)
        MIXERCONTROL_CONTROLTYPE_UNSIGNEDMETER = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_UNSIGNED)
        MIXERCONTROL_CONTROLTYPE_BOOLEAN = (MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_SC_SWITCH_BOOLEAN Or MIXERCONTROL_CT_UNITS_BOOLEAN)
        MIXERCONTROL_CONTROLTYPE_ONOFF = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 1)
        MIXERCONTROL_CONTROLTYPE_MUTE = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 2)
        MIXERCONTROL_CONTROLTYPE_MONO = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 3)
        MIXERCONTROL_CONTROLTYPE_LOUDNESS = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 4)
        MIXERCONTROL_CONTROLTYPE_STEREOENH = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 5)
        MIXERCONTROL_CONTROLTYPE_BUTTON = (MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_SC_SWITCH_BUTTON Or MIXERCONTROL_CT_UNITS_BOOLEAN)
        MIXERCONTROL_CONTROLTYPE_DECIBELS = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_DECIBELS)
        MIXERCONTROL_CONTROLTYPE_SIGNED = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_SIGNED)
        MIXERCONTROL_CONTROLTYPE_UNSIGNED = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_UNSIGNED)
        MIXERCONTROL_CONTROLTYPE_PERCENT = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_PERCENT)
        MIXERCONTROL_CONTROLTYPE_SLIDER = (MIXERCONTROL_CT_CLASS_SLIDER Or MIXERCONTROL_CT_UNITS_SIGNED)
        MIXERCONTROL_CONTROLTYPE_PAN = (MIXERCONTROL_CONTROLTYPE_SLIDER + 1)
        MIXERCONTROL_CONTROLTYPE_QSOUNDPAN = (MIXERCONTROL_CONTROLTYPE_SLIDER + 2)
        MIXERCONTROL_CONTROLTYPE_FADER = (MIXERCONTROL_CT_CLASS_FADER Or MIXERCONTROL_CT_UNITS_UNSIGNED)
        MIXERCONTROL_CONTROLTYPE_VOLUME = (MIXERCONTROL_CONTROLTYPE_FADER + 1)
        MIXERCONTROL_CONTROLTYPE_BASS = (MIXERCONTROL_CONTROLTYPE_FADER + 2)
        MIXERCONTROL_CONTROLTYPE_TREBLE = (MIXERCONTROL_CONTROLTYPE_FADER + 3)
        MIXERCONTROL_CONTROLTYPE_EQUALIZER = (MIXERCONTROL_CONTROLTYPE_FADER + 4)
        MIXERCONTROL_CONTROLTYPE_SINGLESELECT = (MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_SC_LIST_SINGLE Or MIXERCONTROL_CT_UNITS_BOOLEAN)
        MIXERCONTROL_CONTROLTYPE_MUX = (MIXERCONTROL_CONTROLTYPE_SINGLESELECT + 1)
        MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT = (MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_SC_LIST_MULTIPLE Or MIXERCONTROL_CT_UNITS_BOOLEAN)
        MIXERCONTROL_CONTROLTYPE_MIXER = (MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT + 1)
        MIXERCONTROL_CONTROLTYPE_MICROTIME = (MIXERCONTROL_CT_CLASS_TIME Or MIXERCONTROL_CT_SC_TIME_MICROSECS Or MIXERCONTROL_CT_UNITS_UNSIGNED)
        MIXERCONTROL_CONTROLTYPE_MILLITIME = (MIXERCONTROL_CT_CLASS_TIME Or MIXERCONTROL_CT_SC_TIME_MILLISECS Or MIXERCONTROL_CT_UNITS_UNSIGNED)


    End Enum

    ''' <summary>
    ''' The line that GetVolume and SetVolume look up; it starts at speakers and changes only
    ''' through the ComponentType setter.
    ''' </summary>
    Private _ComponentType As defComponentType = defComponentType.MIXERLINE_COMPONENTTYPE_DST_SPEAKERS
    ''' <summary>
    ''' A Declare with no Ansi or Unicode modifier marshals strings as ANSI, which matches the
    ''' A-suffixed entry points. Handles and device IDs are passed as 32-bit Integers.
    ''' </summary>
    Private Declare Function mixerClose Lib "winmm.dll" (ByVal hmx As Integer) As Integer
    Private Declare Function mixerGetControlDetailsA Lib "winmm.dll" (ByVal hmxobj As Integer, _
                            ByRef pmxcd As MIXERCONTROLDETAILS, _
                            ByVal fdwDetails As Integer) As Integer
    Private Declare Function mixerGetDevCapsA Lib "winmm.dll" (ByVal uMxId As Integer, _
                            ByVal pmxcaps As MIXERCAPS, _
                            ByVal cbmxcaps As Integer) As Integer
    Private Declare Function mixerGetDevCaps Lib "winmm.dll" Alias "mixerGetDevCapsA" (ByVal uMxId As Integer, _
                            ByRef pmxcaps As MIXERCAPS, _
                            ByVal cbmxcaps As Integer) As Integer
    Private Declare Function mixerGetID Lib "winmm.dll" (ByVal hmxobj As Integer, _
                            ByVal pumxID As Integer, _
                            ByVal fdwId As Integer) As Integer
    Private Declare Function mixerGetLineControlsA Lib "winmm.dll" (ByVal hmxobj As Integer, _
                            ByRef pmxlc As MIXERLINECONTROLS, _
                            ByVal fdwControls As Integer) As Integer
    Private Declare Function mixerGetLineInfoA Lib "winmm.dll" (ByVal hmxobj As Integer, _
                            ByRef pmxl As MIXERLINE, _
                            ByVal fdwInfo As Integer) As Integer
    Private Declare Function mixerGetNumDevs Lib "winmm.dll" () As Integer
    Private Declare Function mixerMessage Lib "winmm.dll" (ByVal hmx As Integer, _
                            ByVal uMsg As Integer, _
                            ByVal dwParam1 As Integer, _
                            ByVal dwParam2 As Integer) As Integer
    ''' <summary>
    ''' mixerOpen writes the new handle into phmx. Passing 0 for the callback, instance and flags
    ''' opens device uMxId without notifications.
    ''' </summary>
    Private Declare Function mixerOpen Lib "winmm.dll" (ByRef phmx As Integer, _
                            ByVal uMxId As Integer, _
                            ByVal dwCallback As Integer, _
                            ByVal dwInstance As Integer, _
                            ByVal fdwOpen As Integer) As Integer
    Private Declare Function mixerSetControlDetails Lib "winmm.dll" (ByVal hmxobj As Integer, _
                            ByRef pmxcd As MIXERCONTROLDETAILS, _
                            ByVal fdwDetails As Integer) As Integer

    Private Structure MIXERCAPS
        Dim wMid As Short
        Dim wPid As Short
        Dim vDriverVersion As Integer
        <MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN), VBFixedString(MAXPNAMELEN)> Public szPname As String
        Dim fdwSupport As Integer
        Dim cDestinations As Integer
    End Structure

    ''' <summary>
    ''' Receives the control found by GetVolumeControl. dwControlID is what the later detail calls
    ''' address, and lMinimum and lMaximum are the range that SetVolume clamps to and that GetVolume
    ''' copies into Minimum and Maximum.
    ''' </summary>
    Private Structure MIXERCONTROL
        Dim cbStruct As Integer
        Public dwControlID As Integer
        Public dwControlType As Integer
        Public fdwControl As Integer
        Public cMultipleItems As Integer
        <MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> Public szShortName As String
        <MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> Public szName As String
        Public lMinimum As Integer
        Public lMaximum As Integer
        <MarshalAs(Runtime.InteropServices.UnmanagedType.U4)> Public reserved As Integer
    End Structure

    ''' <summary>
    ''' Request block for reading or writing a control value. dwControlID picks the control,
    ''' cChannels and item shape the value array, and paDetails points to unmanaged memory holding
    ''' cbDetails bytes per value.
    ''' </summary>
    Private Structure MIXERCONTROLDETAILS
        Dim cbStruct As Integer
        Dim dwControlID As Integer
        Dim cChannels As Integer
        Dim item As Integer
        Dim cbDetails As Integer
        Dim paDetails As IntPtr
    End Structure

    ''' <summary>
    ''' One unsigned value in the form winmm reads or writes it for fader-class controls such as
    ''' volume.
    ''' </summary>
    Private Structure MIXERCONTROLDETAILS_UNSIGNED
        Dim dwValue As Integer
    End Structure

    ''' <summary>
    ''' Filled in for one call. The caller sets cbStruct and dwComponentType; winmm returns
    ''' dwLineID, which is used to ask for the line's controls, and the names that become Name and
    ''' ShortName.
    ''' </summary>
    Private Structure MIXERLINE
        Public cbStruct As Integer
        Public dwDestination As Integer
        Public dwSource As Integer
        Public dwLineID As Integer
        Public fdwLine As Integer
        Public dwUser As Integer
        Public dwComponentType As Integer
        Public cChannels As Integer
        Public cConnections As Integer
        Public cControls As Integer
        <MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> Public szShortName As String
        <MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> Public szName As String
        Public dwType As Integer
        Public dwDeviceID As Integer
        Public wMid As Integer
        Public wPid As Integer
        Public vDriverVersion As Integer
        <MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> Public szPname As String

    End Structure

    ''' <summary>
    ''' Under MIXER_GETLINECONTROLSF_ONEBYTYPE, winmm reads dwControl as the wanted control type.
    ''' pamxctrl must point to cControls records of cbmxctrl bytes each.
    ''' </summary>
    Private Structure MIXERLINECONTROLS
        Public cbStruct As Integer
        Public dwLineID As Integer
        Public dwControl As Integer
        Public cControls As Integer
        Public cbmxctrl As Integer
        Public pamxctrl As IntPtr
    End Structure

    ''' <summary>
    ''' Returns the text before the first Chr(0); for example "Speakers" &amp; Chr(0) &amp; "xx"
    ''' gives "Speakers". Text without a null character makes IndexOf return -1, so Substring throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Function TrimNull(ByRef text As String) As String
        Dim posi As Integer
        posi = text.IndexOf(Chr(0))
        TrimNull = text.Substring(0, posi)
    End Function


    ''' <summary>
    ''' Chains three winmm queries, each using the result of the one before. Looking up the line by
    ''' component type gives dwLineID. Asking that line for its control of ctrlType gives
    ''' dwControlID. Reading that control gives vCurrentVol. Along the way it resets and then
    ''' refills _Name and _ShortName.
    ''' </summary>
    Private Function GetVolumeControl(ByVal hmixer As Integer, _
                               ByVal componentType As defComponentType, _
                               ByVal ctrlType As defControlType, _
                               ByRef mxc As MIXERCONTROL, _
                               ByRef vCurrentVol As Integer) As Boolean

        '     hmixer:           Handle to an open mixer device. 
        '                       You can use a mixer handle instead of a device ID in this parameter if the following flag is not specified.
        '     componentType:    One of the MIXERLINE_COMPONENTTYPE_* constants
        '     ctrlType:         One of the MIXERCONTROL_CONTROLTYPE_* constants.
        '                       If the MIXER_GETLINECONTROLSF_ONEBYTYPE flag is not specified, this parameter will be ignored.
        '     mxc:              MIXERCONTROL structure instance that is filled with 
        '                       data about the first volume control
        '                       associated with the mixer line.
        '
        '     vCurrentVol:      Current VOLUME (value between 0 and 65535) set for
        '                       the MIXER LINE associated with the given [componentType].
        '
        '     GetVolumeControl: Returns True on success, False on failure.

        Dim mxlc As New MIXERLINECONTROLS
        Dim mxl As New MIXERLINE
        Dim mxcd As New MIXERCONTROLDETAILS
        Dim cdu As New MIXERCONTROLDETAILS_UNSIGNED

        Dim mmRes As Integer
        Dim bRes As Boolean
        Dim mxcdBufSize As Integer
        Dim cduSize As Integer
        Dim mxcBufSize As Integer
        Dim mxcSize As Integer

        mxc = New MIXERCONTROL
        ' -1 survives both early returns, so a caller sees -1 when no line, or no control of the
        ' asked type, was found.
        vCurrentVol = -1

        ' retrieve the mixer destination handle for speakers
        ' fill in the MIXERLINE structure and specify the component type
        mxl.szShortName = New String(" "c, MIXER_SHORT_NAME_CHARS)
        ' The name fields are given filled contents before the call; winmm overwrites them when
        ' the lookup succeeds.
        mxl.szName = New String(" "c, MIXER_LONG_NAME_CHARS)
        mxl.szPname = New String(" "c, MIXER_LONG_NAME_CHARS)

        ' cbStruct tells winmm how large the record is and must be the unmanaged size, which
        ' Marshal.SizeOf gives with the fixed strings included.
        mxl.cbStruct = Marshal.SizeOf(mxl)
        mxl.dwComponentType = componentType
        mmRes = mixerGetLineInfoA(hmixer, mxl, MIXER_GETLINEINFOF_COMPONENTTYPE)
        ' The names are cleared before the lookup, so a failed lookup leaves Name and ShortName
        ' empty rather than still showing the previous line.
        _Name = ""
        _ShortName = ""
        If (MMSYSERR_NOERROR = mmRes) Then
            _Name = mxl.szName
            _ShortName = mxl.szShortName

            ' Now get the volume controls
            mxcBufSize = 152
            mxcSize = Marshal.SizeOf(GetType(MIXERCONTROL))

            ' Cannot allocate a buffer with new,
            ' can be confused with Class Constructor
            mxlc.pamxctrl = Marshal.AllocCoTaskMem(mxcBufSize)
            ' With cControls = 1, the 152-byte block at pamxctrl holds one control record of
            ' cbmxctrl bytes. dwControl carries ctrlType, which winmm reads as the wanted type
            ' under ONEBYTYPE.
            mxlc.cbStruct = Marshal.SizeOf(mxlc)
            mxlc.dwLineID = mxl.dwLineID
            mxlc.dwControl = ctrlType
            mxlc.cControls = 1
            mxlc.cbmxctrl = mxcBufSize
            ' Allocate a buffer for the control
            mxc.cbStruct = mxcBufSize

            ' Get all the volume controls for the line
            ' associated with speakers
            mmRes = mixerGetLineControlsA(hmixer, mxlc, MIXER_GETLINECONTROLSF_ONEBYTYPE)
            If (MMSYSERR_NOERROR = mmRes) Then
                bRes = True
                ' Copies the leading bytes of the buffer into the managed MIXERCONTROL; only the
                ' fields it declares are read.
                mxc = Marshal.PtrToStructure(mxlc.pamxctrl, GetType(MIXERCONTROL))
            Else
                ' Without a volume control there is nothing to read, so Volume stays -1.
                Return False
            End If

            ' One MIXERCONTROLDETAILS_UNSIGNED is enough because cChannels = 1 asks winmm to treat
            ' all channels as one uniform value. item = 0 is used for a control without multiple
            ' items.
            mxcdBufSize = Marshal.SizeOf(GetType(MIXERCONTROLDETAILS))
            cduSize = Marshal.SizeOf(GetType(MIXERCONTROLDETAILS_UNSIGNED))
            mxcd.cbStruct = mxcdBufSize
            mxcd.dwControlID = mxc.dwControlID
            mxcd.paDetails = Marshal.AllocCoTaskMem(cduSize)
            mxcd.cChannels = 1
            mxcd.item = 0
            mxcd.cbDetails = cduSize

            ' Get the control values
            mmRes = mixerGetControlDetailsA(hmixer, mxcd, MIXER_GETCONTROLDETAILSF_VALUE)
            ' bRes is set only by the control lookup, so True means the line and its volume
            ' control were both found. The value is then copied out of paDetails into vCurrentVol.
            cdu = Marshal.PtrToStructure(mxcd.paDetails, GetType(MIXERCONTROLDETAILS_UNSIGNED))

            vCurrentVol = cdu.dwValue
            Return bRes
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Writes one uniform value to the control named by mxc.dwControlID, the only field read from
    ''' mxc, so mxc must come from a successful GetVolumeControl. It does no clamping: volume has to
    ''' be inside lMinimum to lMaximum already, which SetVolume ensures.
    ''' </summary>
    Private Function SetVolumeControl(ByVal hmixer As Integer, _
                               ByVal mxc As MIXERCONTROL, _
                               ByVal volume As Integer) As Boolean

        '     hmixer:           Handle to an open mixer device. 
        '                       You can use a mixer handle instead of a device ID in this parameter if the following flag is not specified.
        '
        '     mxc:              MIXERCONTROL structure instance that is filled with 
        '                       data about the first volume control
        '                       associated with the mixer line.
        '
        '     volume:           New Volume (0 - 65535)
        '
        '     SetVolumeControl: Returns True on success, False on failure.

        Dim mxcd As New MIXERCONTROLDETAILS
        Dim mmRes As Integer
        Dim bRes As Boolean

        ' Storage for detailed information

        ' Get the specified mixer control details
        Dim mxlc As MIXERLINECONTROLS
        Dim cdu As New MIXERCONTROLDETAILS_UNSIGNED


        ' Same request shape as the read in GetVolumeControl: item 0, one uniform channel and one
        ' MIXERCONTROLDETAILS_UNSIGNED of data.
        mxcd.item = 0
        mxcd.dwControlID = mxc.dwControlID
        mxcd.cbStruct = Marshal.SizeOf(mxcd)
        mxcd.cbDetails = Marshal.SizeOf(cdu)
        mxcd.cChannels = 1
        ' Set the new value for both left and right speaker
        cdu.dwValue = volume
        'Set the control value
        mxlc = New MIXERLINECONTROLS
        Marshal.PtrToStructure(mxlc.pamxctrl, GetType(MIXERCONTROL))

        ' The value is copied into fresh unmanaged memory because winmm reads it through
        ' paDetails. fDeleteOld is False because the new block holds nothing to free.
        mxcd.paDetails = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(MIXERCONTROLDETAILS_UNSIGNED)))
        Marshal.StructureToPtr(cdu, mxcd.paDetails, False)
        mmRes = mixerSetControlDetails(hmixer, mxcd, MIXER_SETCONTROLDETAILSF_VALUE)
        ' True only when winmm accepted the value. SetVolume ignores this result and instead
        ' checks by reading the value back.
        If (MMSYSERR_NOERROR = mmRes) Then
            bRes = True
        Else
            bRes = False
        End If
        Return bRes
    End Function


    ''' <summary>
    ''' _Maximum and _Minimum start at the range 0 to 65535. GetVolume replaces both with the
    ''' driver's range each time it runs, and sets both to 0 when the lookup fails.
    ''' </summary>
    Private _Maximum As Integer = 65535
    Private _Minimum As Integer = 0
    ''' <summary>
    ''' Device identifier handed to mixerOpen and, as the mixer object, to every GetVolumeControl
    ''' call; 0 is the first mixer device.
    ''' </summary>
    Private _MixerID As Integer
    ''' <summary>
    ''' Written only by GetVolumeControl from the line it found, and empty after a failed lookup.
    ''' </summary>
    Private _Name As String = ""
    Private _ShortName As String = ""

    ''' <summary>
    ''' Changing the line clears Name and queries the new line at once, so Name, ShortName, Maximum
    ''' and Minimum describe that line right after the set; the level read by that query is
    ''' discarded.
    ''' </summary>
    <Category("Properties"), _
    DesignOnly(False), _
    Browsable(True), _
    [ReadOnly](False), _
    Description("Returns/Sets ComponentType Property"), _
    Bindable(False), _
    DefaultValue("")> Public Property ComponentType() As defComponentType
        Get
            ComponentType = _ComponentType
        End Get
        Set(ByVal Value As defComponentType)
            _ComponentType = Value
            _Name = ""
            GetVolume(_ComponentType)
        End Set
    End Property


    ''' <summary>
    ''' A value set here lasts only until the next GetVolume, which overwrites it with the control's
    ''' lMaximum; SetVolume never reads it.
    ''' </summary>
    <Category("Properties"), _
    DesignOnly(False), _
    Browsable(True), _
    [ReadOnly](False), _
    Description("Returns/Sets Maximum Property"), _
    Bindable(False), _
    DefaultValue("")> Public Property Maximum() As Integer
        Get
            Maximum = _Maximum
        End Get
        Set(ByVal Value As Integer)
            _Maximum = Value
        End Set
    End Property


    ''' <summary>
    ''' Comes from the control's lMinimum at the last GetVolume. It is 0 before any lookup and after
    ''' a failed one.
    ''' </summary>
    <Category("Properties"), _
    DesignOnly(False), _
    Browsable(True), _
    [ReadOnly](True), _
    Description("Returns/Sets Minimum Property"), _
    Bindable(False), _
    DefaultValue("")> Public ReadOnly Property Minimum() As Integer
        Get
            Minimum = _Minimum
        End Get
    End Property

    ''' <summary>
    ''' Setting it queries nothing, so Name and the range keep describing the previous device until
    ''' Volume is read or ComponentType is set.
    ''' </summary>
    <Category("Properties"), _
    DesignOnly(False), _
    Browsable(True), _
    [ReadOnly](False), _
    Description("Returns/Sets MixerID Property"), _
    Bindable(False), _
    DefaultValue("")> Public Property MixerID() As Integer
        Get
            MixerID = _MixerID
        End Get
        Set(ByVal Value As Integer)
            _MixerID = Value
        End Set
    End Property

    ''' <summary>
    ''' Updated as a side effect of every lookup, including the one inside a Volume write.
    ''' </summary>
    <Category("Properties"), _
    DesignOnly(False), _
    Browsable(True), _
    [ReadOnly](True), _
    Description("Returns/Sets Name Property"), _
    Bindable(False), _
    DefaultValue("")> Public ReadOnly Property Name() As String
        Get
            Name = _Name
        End Get
    End Property


    <Category("Properties"), _
    DesignOnly(False), _
    Browsable(True), _
    [ReadOnly](True), _
    Description("Returns/Sets ShortName Property"), _
    Bindable(False), _
    DefaultValue("")> Public ReadOnly Property ShortName() As String
        Get
            ShortName = _ShortName
        End Get
    End Property


    ''' <summary>
    ''' Each read opens the device and returns the current level, or -1 when the line or its volume
    ''' control is missing. Each write goes through SetVolume and can throw.
    ''' </summary>
    <Category("Properties"), _
    DesignOnly(False), _
    Browsable(True), _
    [ReadOnly](False), _
    Description("Returns/Sets Volume Property"), _
    Bindable(False), _
    DefaultValue("")> Public Property Volume() As Integer
        Get
            Volume = GetVolume(_ComponentType)
        End Get
        Set(ByVal Value As Integer)
            SetVolume(_ComponentType, Value)
        End Set
    End Property


    ''' <summary>
    ''' Also refreshes Maximum and Minimum, so reading Volume updates them. After a failed lookup
    ''' mxc has a zero range, so Maximum and Minimum both become 0 and the result is -1.
    ''' </summary>
    Private Function GetVolume(ByVal dc As defComponentType) As Integer
        Dim mxc As MIXERCONTROL
        Dim vol As Integer
        Dim hmx As Integer
        ' call get volume control
        mixerOpen(hmx, _MixerID, 0, 0, 0)
        ' GetVolumeControl receives _MixerID; with no MIXER_OBJECTF bit in its flags, winmm reads
        ' that argument as a mixer device identifier.
        GetVolumeControl(_MixerID, dc, defControlType.MIXERCONTROL_CONTROLTYPE_VOLUME, mxc, vol)
        _Maximum = mxc.lMaximum
        _Minimum = mxc.lMinimum
        mixerClose(hmx)
        Return vol

    End Function

    ''' <summary>
    ''' Looks up the control, clamps the request, writes it, then reads the level back and throws if
    ''' it differs. Worked example: with a driver range of 0 to 65535, a request of 70000 becomes
    ''' 65535, which is written and read back equal, so nothing is thrown; a request of -10 becomes
    ''' 0.
    ''' </summary>
    Private Sub SetVolume(ByVal dc As defComponentType, ByVal vVolume As Integer)
        Dim mxc As MIXERCONTROL
        Dim vol As Integer
        Dim hmx As Integer
        Dim found As Boolean

        ' call get volume control
        vol = vVolume
        mixerOpen(hmx, _MixerID, 0, 0, 0)
        ' This first lookup overwrites vol with the current level, or -1. It refreshes Name and
        ' ShortName, but not Maximum or Minimum.
        found = GetVolumeControl(_MixerID, dc, defControlType.MIXERCONTROL_CONTROLTYPE_VOLUME, mxc, vol)

        ' Clamp to the range the driver reports for this control, not to the Maximum property. If
        ' the line or control lookup failed, mxc is all zero, so any request clamps to 0 and
        ' nothing is set; the read-back below then throws.
        If (vVolume > mxc.lMaximum) Then vVolume = mxc.lMaximum
        If (vVolume < mxc.lMinimum) Then vVolume = mxc.lMinimum
        ' The write happens only when found is True, which requires both the line lookup and the
        ' control lookup to have succeeded.
        If found Then SetVolumeControl(_MixerID, mxc, vVolume)
        'Verify change
        GetVolumeControl(_MixerID, dc, defControlType.MIXERCONTROL_CONTROLTYPE_VOLUME, mxc, vol)
        ' The check needs exact equality between the clamped request and the value read back, so
        ' any other read-back value raises the exception.
        If vVolume <> vol Then Throw New Exception("Cannot Set Volume")

        mixerClose(hmx)
    End Sub
End Class

#End Region
