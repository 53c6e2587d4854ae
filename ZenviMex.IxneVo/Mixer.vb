''' <summary>
''' Wraps one WinMM mixer device as a collection of MixerLine objects and answers device-level
''' questions by calling winmm.dll directly. The constructor and the MixerID setter both run
''' GetMixerLines. It probes the speaker destination and eight source line types on the device whose
''' index is held in _MixerID. It keeps each line that reports a name and a positive maximum. The
''' setter clears the list first, so lines from the previously selected device do not remain. The
''' collection methods work straight on InnerList. The device count and name queries go through the
''' Declare functions, using the structures and constants defined at the top.
''' </summary>
<System.Serializable()> Public Class Mixer
	Inherits System.Collections.CollectionBase

	'Needed for WinMM function
	Private Structure MIXERCONTROL
		''' <summary>
		''' Field order and types follow the native control record, because the marshaler lays the
		''' fields out one after another. The two name fields are fixed-length inline character
		''' buffers of 16 and 64 characters, so Marshal.SizeOf counts them as part of the structure
		''' rather than as pointers.
		''' </summary>
		Dim cbStruct As Integer
		Dim dwControlID As Integer
		Dim dwControlType As Integer
		Dim fdwControl As Integer
		Dim cMultipleItems As Integer
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> Public szShortName As String
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> Public szName As String
		Dim lMinimum As Integer
		Dim lMaximum As Integer
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U4)> Public reserved As Integer
	End Structure
	''' <summary>
	''' This is the line record that mixerGetLineInfoA fills. It holds destination, source and line
	''' IDs, then counts of channels, connections and controls, then two inline name buffers. It
	''' ends with target-device fields, including a 32-character product name. Changing the order or
	''' a buffer length changes the size and offsets that the native function expects.
	''' </summary>
	Private Structure MIXERLINESTRUCT
		Dim cbStruct As Integer
		Dim dwDestination As Integer
		Dim dwSource As Integer
		Dim dwLineID As Integer
		Dim fdwLine As Integer
		Dim dwUser As Integer
		Dim dwComponentType As Integer
		Dim cChannels As Integer
		Dim cConnections As Integer
		Dim cControls As Integer
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_SHORT_NAME_CHARS)> Public szShortName As String
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MIXER_LONG_NAME_CHARS)> Public szName As String
		Dim dwType As Integer
		Dim dwDeviceID As Integer
		Dim wMid As Integer
		Dim wPid As Integer
		Dim vDriverVersion As Integer
		<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> Public szPname As String
	End Structure
	''' <summary>
	''' Holds one unsigned value per channel, read or written through MIXERCONTROLDETAILS.paDetails.
	''' Its 4-byte size is what cbDetails would carry for unsigned controls.
	''' </summary>
	Private Structure MIXERCONTROLDETAILS_UNSIGNED
		Dim dwValue As Integer
	End Structure
	''' <summary>
	''' This is the request block for mixerGetLineControlsA. dwLineID picks the line. dwControl
	''' carries a control type when MIXER_GETLINECONTROLSF_ONEBYTYPE is used. pamxctrl points to
	''' unmanaged memory for cControls records of cbmxctrl bytes each.
	''' </summary>
	Private Structure MIXERLINECONTROLS
		Dim cbStruct As Integer
		Dim dwLineID As Integer
		Dim dwControl As Integer
		Dim cControls As Integer
		Dim cbmxctrl As Integer
		Dim pamxctrl As IntPtr
	End Structure
	''' <summary>
	''' Holds device capabilities returned by mixerGetDevCaps. wMid and wPid are 16-bit in the
	''' native record, so they are Short here. szPname is the 32-character inline buffer that
	''' GetMixerName hands back as the mixer's name.
	''' </summary>
	Private Structure MIXERCAPS
		Dim wMid As Short
		Dim wPid As Short
		Dim vDriverVersion As Integer
		<VBFixedString(MAXPNAMELEN), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=MAXPNAMELEN)> Dim szPname As String
		Dim fdwSupport As Integer
		Dim cDestinations As Integer
	End Structure
	''' <summary>
	''' This is the request block for reading or writing a control's value. dwControlID names the
	''' control and cChannels the channel count. paDetails points to unmanaged memory of cbDetails
	''' bytes per channel.
	''' </summary>
	Private Structure MIXERCONTROLDETAILS
		Dim cbStruct As Integer
		Dim dwControlID As Integer
		Dim cChannels As Integer
		Dim item As Integer
		Dim cbDetails As Integer
		Dim paDetails As IntPtr
	End Structure

	'Some needed constants
	Private Const MMSYSERR_NOERROR As Integer = 0
	''' <summary>
	''' These lengths, in characters, feed the SizeConst of every inline name buffer. Changing them
	''' changes Marshal.SizeOf and the structure layout seen by winmm.dll.
	''' </summary>
	Private Const MAXPNAMELEN As Integer = 32
	Private Const MIXER_LONG_NAME_CHARS As Integer = 64
	Private Const MIXER_SHORT_NAME_CHARS As Integer = 16
	''' <summary>
	''' These flag values go in the last argument of the get and set calls and tell the function how
	''' to read the request block. COMPONENTTYPE looks a line up by its dwComponentType instead of
	''' by its index.
	''' </summary>
	Private Const MIXER_GETLINEINFOF_COMPONENTTYPE As Integer = &H3
	Private Const MIXER_GETCONTROLDETAILSF_VALUE As Integer = &H0
	Private Const MIXER_GETLINECONTROLSF_ONEBYTYPE As Integer = &H2
	Private Const MIXER_SETCONTROLDETAILSF_VALUE As Integer = &H0
	Private Const MIXER_GETLINECONTROLSF_ALL As Integer = &H0
	''' <summary>
	''' Destination types are consecutive small numbers starting at 0. DST_LAST has the same value
	''' as VOICEIN (8), so it is an inclusive upper bound, not a separate type.
	''' </summary>
	Private Const MIXERLINE_COMPONENTTYPE_DST_FIRST As Integer = &H0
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
	''' Source types start at &amp;H1000 (4096), so WAVEOUT is 4096 + 8 = 4104. SRC_LAST equals
	''' ANALOG and marks the inclusive upper bound.
	''' </summary>
	Private Const MIXERLINE_COMPONENTTYPE_SRC_FIRST As Integer = &H1000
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

	'Constanly are defined in an enumeration as a reminder
	'This causes a problem though cause you have to convert the enumerated value to a constant.
	'Make sure you call the values held in these enumerations by their global constant equavalent
	'so you don't run into problems later
	Public Enum defCompDst
		''' <summary>
		''' This is a public copy of the private destination constants with the same values, so
		''' callers can name a type. For example, SPEAKERS is 0 + 4 = 4.
		''' </summary>
		MIXERLINE_COMPONENTTYPE_DST_FIRST = 0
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

	''' <summary>
	''' This is a public copy of the private source constants with identical values. GetMixerLines
	''' does not use it; it picks line types from MixerLine.defComponentType.
	''' </summary>
	Public Enum defCompSrc
		MIXERLINE_COMPONENTTYPE_SRC_FIRST = &H1000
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
	''' These are the decimal forms of the composed control-type constants below. For example,
	''' VOLUME 1342373889 is &amp;H50030001 and MUTE 536936450 is &amp;H20010002.
	''' </summary>
	Public Enum defControlType
		MIXERCONTROL_CONTROLTYPE_CUSTOM = 0
		MIXERCONTROL_CONTROLTYPE_BOOLEANMETER = 268500992
		MIXERCONTROL_CONTROLTYPE_SIGNEDMETER = 268566528
		MIXERCONTROL_CONTROLTYPE_PEAKMETER = 268566529
		MIXERCONTROL_CONTROLTYPE_UNSIGNEDMETER = 268632064
		MIXERCONTROL_CONTROLTYPE_BOOLEAN = 536936448
		MIXERCONTROL_CONTROLTYPE_ONOFF = 536936449
		MIXERCONTROL_CONTROLTYPE_MUTE = 536936450
		MIXERCONTROL_CONTROLTYPE_MONO = 536936451
		MIXERCONTROL_CONTROLTYPE_LOUDNESS = 536936452
		MIXERCONTROL_CONTROLTYPE_STEREOENH = 536936453
		MIXERCONTROL_CONTROLTYPE_BUTTON = 553713664
		MIXERCONTROL_CONTROLTYPE_DECIBELS = 805568512
		MIXERCONTROL_CONTROLTYPE_SIGNED = 805437440
		MIXERCONTROL_CONTROLTYPE_UNSIGNED = 805502976
		MIXERCONTROL_CONTROLTYPE_PERCENT = 805634048
		MIXERCONTROL_CONTROLTYPE_SLIDER = 1073872896
		MIXERCONTROL_CONTROLTYPE_PAN = 1073872897
		MIXERCONTROL_CONTROLTYPE_QSOUNDPAN = 1073872898
		MIXERCONTROL_CONTROLTYPE_FADER = 1342373888
		MIXERCONTROL_CONTROLTYPE_VOLUME = 1342373889
		MIXERCONTROL_CONTROLTYPE_BASS = 1342373890
		MIXERCONTROL_CONTROLTYPE_TREBLE = 1342373891
		MIXERCONTROL_CONTROLTYPE_EQUALIZER = 1342373892
		MIXERCONTROL_CONTROLTYPE_SINGLESELECT = 1879113728
		MIXERCONTROL_CONTROLTYPE_MUX = 1879113729
		MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT = 1895890944
		MIXERCONTROL_CONTROLTYPE_MIXER = 1895890945
		MIXERCONTROL_CONTROLTYPE_MICROTIME = 1610809344
		MIXERCONTROL_CONTROLTYPE_MILLITIME = 1627586560
	End Enum

	''' <summary>
	''' A control type is a bit field: the top nibble is the class, the next nibble is the subclass,
	''' and bits 16 to 23 are the units. Masking a type with this value isolates its class. As a VB
	''' Integer literal, &amp;HF0000000 is negative, which does not change the result of an And.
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

	' Mixer control display-hint subclasses for ControlType
	Private Const MIXERCONTROL_CT_SUBCLASS_MASK As Integer = &HF000000

	' Mixer control display-hint subclasses for Switch controls
	Private Const MIXERCONTROL_CT_SC_SWITCH_BOOLEAN As Integer = &H0
	Private Const MIXERCONTROL_CT_SC_SWITCH_BUTTON As Integer = &H1000000

	' Mixer control display-hint subclasses for Meter controls
	Private Const MIXERCONTROL_CT_SC_METER_POLLED As Integer = &H0

	' Mixer control display-hint subclasses for Time controls
	Private Const MIXERCONTROL_CT_SC_TIME_MICROSECS As Integer = &H0
	Private Const MIXERCONTROL_CT_SC_TIME_MILLISECS As Integer = &H1000000

	' Mixer control display-hint subclasses for List controls
	Private Const MIXERCONTROL_CT_SC_LIST_SINGLE As Integer = &H0
	Private Const MIXERCONTROL_CT_SC_LIST_MULTIPLE As Integer = &H1000000

	' Mixer control display-hint "unit" sizes for ControlType
	Private Const MIXERCONTROL_CT_UNITS_MASK As Integer = &HFF0000
	''' <summary>
	''' Units occupy bits 16 to 23, so &amp;H10000 marks boolean, &amp;H30000 unsigned and
	''' &amp;H50000 percent.
	''' </summary>
	Private Const MIXERCONTROL_CT_UNITS_CUSTOM As Integer = &H0
	Private Const MIXERCONTROL_CT_UNITS_BOOLEAN As Integer = &H10000
	Private Const MIXERCONTROL_CT_UNITS_SIGNED As Integer = &H20000
	Private Const MIXERCONTROL_CT_UNITS_UNSIGNED As Integer = &H30000
	Private Const MIXERCONTROL_CT_UNITS_DECIBELS As Integer = &H40000
	Private Const MIXERCONTROL_CT_UNITS_PERCENT As Integer = &H50000

	''' <summary>
	''' Each composed type ORs a class, a subclass and units. Example: FADER is &amp;H50000000 Or
	''' &amp;H30000 = &amp;H50030000 (1342373888). VOLUME adds 1 to give 1342373889, the value
	''' listed in defControlType.
	''' </summary>
	Private Const MIXERCONTROL_CONTROLTYPE_CUSTOM As Integer = (MIXERCONTROL_CT_CLASS_CUSTOM Or MIXERCONTROL_CT_UNITS_CUSTOM)
	' Meter controls
	Private Const MIXERCONTROL_CONTROLTYPE_BOOLEANMETER As Integer = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_BOOLEAN)
	Private Const MIXERCONTROL_CONTROLTYPE_SIGNEDMETER As Integer = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_SIGNED)
	''' <summary>
	''' PEAKMETER is SIGNEDMETER plus one: &amp;H10020000 + 1 = &amp;H10020001 (268566529). Class
	''' and units stay the same and only the low word changes.
	''' </summary>
	Private Const MIXERCONTROL_CONTROLTYPE_PEAKMETER As Integer = (MIXERCONTROL_CONTROLTYPE_SIGNEDMETER + 1)
	Private Const MIXERCONTROL_CONTROLTYPE_UNSIGNEDMETER As Integer = (MIXERCONTROL_CT_CLASS_METER Or MIXERCONTROL_CT_SC_METER_POLLED Or MIXERCONTROL_CT_UNITS_UNSIGNED)

	' Switch controls
	Private Const MIXERCONTROL_CONTROLTYPE_BOOLEAN As Integer = (MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_SC_SWITCH_BOOLEAN Or MIXERCONTROL_CT_UNITS_BOOLEAN)
	''' <summary>
	''' The switch variants share BOOLEAN's class and units and differ only in the low word. BOOLEAN
	''' is &amp;H20010000, so MUTE, at +2, is &amp;H20010002.
	''' </summary>
	Private Const MIXERCONTROL_CONTROLTYPE_ONOFF As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 1)
	Private Const MIXERCONTROL_CONTROLTYPE_MUTE As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 2)
	Private Const MIXERCONTROL_CONTROLTYPE_MONO As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 3)
	Private Const MIXERCONTROL_CONTROLTYPE_LOUDNESS As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 4)
	Private Const MIXERCONTROL_CONTROLTYPE_STEREOENH As Integer = (MIXERCONTROL_CONTROLTYPE_BOOLEAN + 5)
	''' <summary>
	''' BUTTON differs from BOOLEAN only in the subclass nibble (&amp;H1000000), giving
	''' &amp;H21010000 (553713664).
	''' </summary>
	Private Const MIXERCONTROL_CONTROLTYPE_BUTTON As Integer = (MIXERCONTROL_CT_CLASS_SWITCH Or MIXERCONTROL_CT_SC_SWITCH_BUTTON Or MIXERCONTROL_CT_UNITS_BOOLEAN)

	' Numeric controls
	Private Const MIXERCONTROL_CONTROLTYPE_DECIBELS As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_DECIBELS)
	Private Const MIXERCONTROL_CONTROLTYPE_SIGNED As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_SIGNED)
	Private Const MIXERCONTROL_CONTROLTYPE_UNSIGNED As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_UNSIGNED)
	Private Const MIXERCONTROL_CONTROLTYPE_PERCENT As Integer = (MIXERCONTROL_CT_CLASS_NUMBER Or MIXERCONTROL_CT_UNITS_PERCENT)

	' Slider controls
	Private Const MIXERCONTROL_CONTROLTYPE_SLIDER As Integer = (MIXERCONTROL_CT_CLASS_SLIDER Or MIXERCONTROL_CT_UNITS_SIGNED)
	Private Const MIXERCONTROL_CONTROLTYPE_PAN As Integer = (MIXERCONTROL_CONTROLTYPE_SLIDER + 1)
	Private Const MIXERCONTROL_CONTROLTYPE_QSOUNDPAN As Integer = (MIXERCONTROL_CONTROLTYPE_SLIDER + 2)

	' Fader controls
	Private Const MIXERCONTROL_CONTROLTYPE_FADER As Integer = (MIXERCONTROL_CT_CLASS_FADER Or MIXERCONTROL_CT_UNITS_UNSIGNED)
	Private Const MIXERCONTROL_CONTROLTYPE_VOLUME As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 1)
	Private Const MIXERCONTROL_CONTROLTYPE_BASS As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 2)
	Private Const MIXERCONTROL_CONTROLTYPE_TREBLE As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 3)
	Private Const MIXERCONTROL_CONTROLTYPE_EQUALIZER As Integer = (MIXERCONTROL_CONTROLTYPE_FADER + 4)

	' Single Select controls
	Private Const MIXERCONTROL_CONTROLTYPE_SINGLESELECT As Integer = (MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_SC_LIST_SINGLE Or MIXERCONTROL_CT_UNITS_BOOLEAN)
	Private Const MIXERCONTROL_CONTROLTYPE_MUX As Integer = (MIXERCONTROL_CONTROLTYPE_SINGLESELECT + 1)

	''' <summary>
	''' This is the list class with the multiple subclass and boolean units: &amp;H70000000 Or
	''' &amp;H1000000 Or &amp;H10000 = &amp;H71010000 (1895890944). MIXER is that value plus one.
	''' </summary>
	Private Const MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT As Integer = (MIXERCONTROL_CT_CLASS_LIST Or MIXERCONTROL_CT_SC_LIST_MULTIPLE Or MIXERCONTROL_CT_UNITS_BOOLEAN)
	Private Const MIXERCONTROL_CONTROLTYPE_MIXER As Integer = (MIXERCONTROL_CONTROLTYPE_MULTIPLESELECT + 1)

	' Time controls
	Private Const MIXERCONTROL_CONTROLTYPE_MICROTIME As Integer = (MIXERCONTROL_CT_CLASS_TIME Or MIXERCONTROL_CT_SC_TIME_MICROSECS Or MIXERCONTROL_CT_UNITS_UNSIGNED)
	''' <summary>
	''' The time class with the milliseconds subclass and unsigned units: &amp;H60000000 Or
	''' &amp;H1000000 Or &amp;H30000 = &amp;H61030000 (1627586560).
	''' </summary>
	Private Const MIXERCONTROL_CONTROLTYPE_MILLITIME As Integer = (MIXERCONTROL_CT_CLASS_TIME Or MIXERCONTROL_CT_SC_TIME_MILLISECS Or MIXERCONTROL_CT_UNITS_UNSIGNED)

#Region " 'Win API Calls "
	''' <summary>
	''' A Declare with no charset keyword marshals strings as Ansi, which matches the A entry points
	''' and the single-byte inline buffers. Handles and device IDs pass as 32-bit Integers. Each
	''' function returns MMSYSERR_NOERROR (0) on success.
	''' </summary>
	Private Declare Function mixerClose Lib "winmm.dll" (ByVal hmx As Integer) As Integer
	Private Declare Function mixerGetControlDetailsA Lib "winmm.dll" (ByVal hmxobj As Integer, ByRef pmxcd As MIXERCONTROLDETAILS, ByVal fdwDetails As Integer) As Integer
	Private Declare Function mixerGetDevCapsA Lib "winmm.dll" (ByVal uMxId As Integer, ByVal pmxcaps As MIXERCAPS, ByVal cbmxcaps As Integer) As Integer
	''' <summary>
	''' There are two bindings to the same export. This ByRef alias passes the structure's address,
	''' so the function's writes reach the caller's copy. GetMixerName uses this one.
	''' </summary>
	Private Declare Function mixerGetDevCaps Lib "winmm.dll" Alias "mixerGetDevCapsA" (ByVal uMxId As Integer, ByRef pmxcaps As MIXERCAPS, ByVal cbmxcaps As Integer) As Integer
	Private Declare Function mixerGetID Lib "winmm.dll" (ByVal hmxobj As Integer, ByVal pumxID As Integer, ByVal fdwId As Integer) As Integer
	Private Declare Function mixerGetLineControlsA Lib "winmm.dll" (ByVal hmxobj As Integer, ByRef pmxlc As MIXERLINECONTROLS, ByVal fdwControls As Integer) As Integer
	Private Declare Function mixerGetLineInfoA Lib "winmm.dll" (ByVal hmxobj As Integer, ByRef pmxl As MIXERLINESTRUCT, ByVal fdwInfo As Integer) As Integer
	Private Declare Function mixerGetNumDevs Lib "winmm.dll" () As Integer
	Private Declare Function mixerMessage Lib "winmm.dll" (ByVal hmx As Integer, ByVal uMsg As Integer, ByVal dwParam1 As Integer, ByVal dwParam2 As Integer) As Integer
	''' <summary>
	''' phmx is ByRef so that the opened handle is written back to the caller. A handle obtained
	''' this way is released with mixerClose.
	''' </summary>
	Private Declare Function mixerOpen Lib "winmm.dll" (ByRef phmx As Integer, ByVal uMxId As Integer, ByVal dwCallback As Integer, ByVal dwInstance As Integer, ByVal fdwOpen As Integer) As Integer
	Private Declare Function mixerSetControlDetails Lib "winmm.dll" (ByVal hmxobj As Integer, ByRef pmxcd As MIXERCONTROLDETAILS, ByVal fdwDetails As Integer) As Integer
#End Region
	Private MixerHandle As Integer = 0
	Private RetVal As Integer = 0
	''' <summary>
	''' Holds the zero-based device index that GetMixerLines and MixerName both read. It starts at
	''' 0, so a new instance works with the first mixer device.
	''' </summary>
	Private _MixerID As Integer = 0

	''' <returns>MixerName As String</returns>
	<System.ComponentModel.Description("Returns/Sets MixerName Property"),
	System.ComponentModel.Category("Properties"),
	System.ComponentModel.DefaultValue(""),
	System.ComponentModel.ReadOnly(True),
	System.ComponentModel.BindableAttribute(False),
	System.ComponentModel.DesignOnly(False),
	System.ComponentModel.Browsable(True)> _
	Public ReadOnly Property MixerName() As String
		Get
			' Each read queries the driver again through GetMixerName, so nothing is cached.
			' _MixerID is passed by reference, but GetMixerName never assigns to it.
			Return GetMixerName(Me._MixerID)
		End Get
	End Property

	''' <returns>MixerID As Integer</returns>
	<System.ComponentModel.Description("Returns/Sets MixerID Property"), _
	System.ComponentModel.Category("Properties"), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.BindableAttribute(False), _
	System.ComponentModel.DesignOnly(False), _
	System.ComponentModel.ReadOnly(False), _
	System.ComponentModel.Browsable(True)> _
	Public Property MixerID() As Integer
		Get
			Return _MixerID
		End Get
		Set(ByVal Value As Integer)
			' The order matters: the new ID must be stored before GetMixerLines runs, because the
			' probe reads _MixerID. The clear drops lines from the earlier device. Assigning the
			' same ID again still rebuilds the list.
			Me._MixerID = Value
			Me.InnerList.Clear()
			Me.GetMixerLines()
		End Set
	End Property

	''' <returns>MixerCount As Integer</returns>
	<System.ComponentModel.Description("Returns/Sets MixerCount Property"), _
	System.ComponentModel.Category("Properties"), _
	System.ComponentModel.DefaultValue(""), _
	System.ComponentModel.BindableAttribute(False), _
	System.ComponentModel.DesignOnly(False), _
	System.ComponentModel.ReadOnly(False), _
	System.ComponentModel.Browsable(True)> _
	Public ReadOnly Property MixerCount() As Integer
		Get
			' The driver is queried on every read. Valid MixerID values run from 0 to this count
			' minus one.
			Return mixerGetNumDevs()
		End Get
	End Property

	Public Sub New()
		' Probes device 0 right away, because _MixerID starts at 0. InnerList is still empty here,
		' so no clear is needed, unlike in the MixerID setter.
		Me.GetMixerLines()
	End Sub

	''' <summary>
	''' Probes nine component types in a fixed order: speakers, then the wave-out, microphone, CD,
	''' line, synthesizer, PC speaker, analog and auxiliary sources. The list keeps that order minus
	''' any skipped types. Each probe uses a new MixerLine, so a rejected one never reaches the
	''' list.
	''' </summary>
	Private Sub GetMixerLines()
		Dim MyMixerLine As New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_DST_SPEAKERS
		Dim i As Integer
		Try
			' Volume is read before Name and Maximum are checked. Any exception from these reads
			' lands in the empty Catch, which skips just this type and lets the remaining probes
			' run.
			i = MyMixerLine.Volume
			' A line is kept only if it has a non-empty name and Maximum is above zero. AndAlso
			' means Maximum is not read when Name is empty.
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		' This repeats the read, check and add steps above for the wave-out source. The blocks
		' below do the same for each remaining type, so a change to the acceptance test has to be
		' made in every block.
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_WAVEOUT
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_MICROPHONE
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_COMPACTDISC
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_LINE
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_SYNTHESIZER
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_PCSPEAKER
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_ANALOG
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing

		MyMixerLine = New MixerLine
		MyMixerLine.MixerID = Me._MixerID
		MyMixerLine.ComponentType = MixerLine.defComponentType.MIXERLINE_COMPONENTTYPE_SRC_AUXILIARY
		Try
			i = MyMixerLine.Volume
			If MyMixerLine.Name <> "" AndAlso MyMixerLine.Maximum > 0 Then
				Me.InnerList.Add(MyMixerLine)
			End If
		Catch ex As Exception
		End Try
		MyMixerLine = Nothing
	End Sub

	''' <summary>
	''' Appends without checking for duplicates and returns the same object. Going through InnerList
	''' bypasses the OnInsert and OnValidate hooks of CollectionBase.
	''' </summary>
	Public Function Add(ByVal Value As MixerLine) As MixerLine
		InnerList.Add(Value)
		Return Value
	End Function

	''' <summary>
	''' Throws ArgumentOutOfRangeException for an index below 0 or at or above Count.
	''' </summary>
	Public Function Item(ByVal Index As Integer) As MixerLine
		Return CType(InnerList.Item(Index), MixerLine)
	End Function

	''' <summary>
	''' Finds the element by equality and returns the stored one. When PLI is absent, IndexOf gives
	''' -1 and the indexer throws ArgumentOutOfRangeException.
	''' </summary>
	Public Function Item(ByVal PLI As MixerLine) As MixerLine
		Dim i As Integer = InnerList.IndexOf(PLI)
		Return CType(InnerList.Item(i), MixerLine)
	End Function

	''' <summary>
	''' Removes the first element equal to PLI. A line that is not in the list is ignored without an
	''' error.
	''' </summary>
	Public Sub Remove(ByVal PLI As MixerLine)
		InnerList.Remove(PLI)
	End Sub

	''' <summary>
	''' Fetches by index first, so an out-of-range index throws. It then removes by value, which
	''' takes the first equal element; if one line was added twice, the earlier copy is the one
	''' removed.
	''' </summary>
	Public Sub Remove(ByVal Index As Integer)
		Dim PLI As MixerLine = CType(InnerList.Item(Index), MixerLine)
		If PLI IsNot Nothing Then
			InnerList.Remove(PLI)
		End If
	End Sub

	''' <summary>
	''' Empties InnerList directly, so the OnClear and OnClearComplete hooks of CollectionBase are
	''' not called.
	''' </summary>
	Public Sub Clear()
		Me.InnerList.Clear()
	End Sub

	''' <summary>
	''' Works as remove-then-insert, so NewIndex counts positions in the shortened list and must be
	''' 0 to Count - 1. Example: with A, B, C, MoveTo(0, 2) removes A to leave B, C, then inserts at
	''' 2 to give B, C, A. With duplicates, the removal takes the first equal element.
	''' </summary>
	Public Sub MoveTo(ByVal Index As Integer, ByVal NewIndex As Integer)
		Dim item As Object = InnerList.Item(Index)
		InnerList.Remove(item)
		InnerList.Insert(NewIndex, item)
		item = Nothing
	End Sub

	''' <summary>
	''' Returns the name of the mixer.
	''' </summary>
	''' <param name="MixID">Integer - by reference</param>
	''' <returns>String</returns>
	Public Function GetMixerName(ByRef MixID As Integer) As String
		Dim pmxCaps As New MIXERCAPS
		pmxCaps.szPname = New String(" "c, MAXPNAMELEN)

		' SizeOf gives the marshaled size, including the 32-character inline name, which the
		' function takes as cbmxcaps. The name is returned whatever the call's return code is. On
		' return, the marshaler turns the inline buffer back into a String that ends at the first
		' null character.
		mixerGetDevCaps(MixID, pmxCaps, System.Runtime.InteropServices.Marshal.SizeOf(pmxCaps))
		Return pmxCaps.szPname
	End Function

End Class
