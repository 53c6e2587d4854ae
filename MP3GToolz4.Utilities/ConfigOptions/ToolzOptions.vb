' Holds the audio, zip, naming and folder settings of the tool as typed fields with built-in
' defaults, exposed through plain properties for a property grid or for code. LoadOptions fills
' every field from the "Options" section through Config.GetXMLSetting, and SaveOptions writes
' every field back through Config.SaveXMLSetting under the same key names. Property setters only
' change memory, so a change outlives the session only if SaveOptions runs afterwards. Each value
' travels as a string, and LoadOptions converts it back with CInt, CBool or a cast to the enum.
Namespace ConfigOptions

	Public Class ToolzOptions : Inherits OptionsCore

#Region "Structures"
		''' <summary>
		''' Members take the implicit values OGG = 0, MP3 = 1 and WMA = 2, and those integers are
		''' what gets stored. Reordering or inserting members would change which encoder an existing
		''' saved number maps to.
		''' </summary>
		Public Enum defEncoder
			OGG
			MP3
			WMA
		End Enum
#End Region
#Region "Declarations"
		''' <summary>
		''' Declared defaults act as the values of a fresh instance. LoadOptions also passes them as
		''' the third argument when reading each key.
		''' </summary>
		Private _AudioBitrate As Integer = 128
		Private _AudioEncoder As defEncoder = defEncoder.MP3
		Private _AutoCreateCueText As Boolean = True
		Private _AutoRenameZip As Boolean = True
		Private _DeleteOldFiles As Boolean = True
		''' <summary>
		''' Empty until LoadOptions or a caller assigns them. They are kept and stored verbatim with
		''' no conversion.
		''' </summary>
		Private _LastDiscNumber As String = ""
		Private _LastOutputFolder As String = ""
		''' <summary>
		''' Kept as an opaque string here; nothing in this class reads the words inside it.
		''' </summary>
		Private _NamingFormat As String = "DISC-TRACK ARTIST - TITLE"
		Private _RecurseFolders As Boolean = True
		Private _RenameBins As Boolean = True
		''' <summary>
		''' Neither this setter nor LoadOptions checks a range, so any integer, including 0 or a
		''' negative one, is kept and saved as given.
		''' </summary>
		Private _ZipCompressionLevel As Integer = 9
#End Region
#Region "Properties"
		''' <summary>
		''' The attribute set is the same on every property. The accessors only read or write the
		''' backing field, with no validation or persistence of their own.
		''' </summary>
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets AudioBitrate Property")> _
		Public Property [AudioBitrate]() As Integer
			Get
				Return _AudioBitrate
			End Get
			Set(ByVal Value As Integer)
				_AudioBitrate = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets AudioEncoder Property")> _
		Public Property [AudioEncoder]() As defEncoder
			Get
				Return _AudioEncoder
			End Get
			Set(ByVal Value As defEncoder)
				_AudioEncoder = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets AutoCreateCueText Property")> _
		Public Property [AutoCreateCueText]() As Boolean
			Get
				Return _AutoCreateCueText
			End Get
			Set(ByVal Value As Boolean)
				_AutoCreateCueText = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets AutoRenameZip Property")> _
		Public Property [AutoRenameZip]() As Boolean
			Get
				Return _AutoRenameZip
			End Get
			Set(ByVal Value As Boolean)
				_AutoRenameZip = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets DeleteOldFiles Property")> _
		Public Property [DeleteOldFiles]() As Boolean
			Get
				Return _DeleteOldFiles
			End Get
			Set(ByVal Value As Boolean)
				_DeleteOldFiles = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets LastDiscNumber Property")> _
		Public Property [LastDiscNumber]() As String
			Get
				Return _LastDiscNumber
			End Get
			Set(ByVal Value As String)
				_LastDiscNumber = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets LastOutputFolder Property")> _
		Public Property [LastOutputFolder]() As String
			Get
				Return _LastOutputFolder
			End Get
			Set(ByVal Value As String)
				_LastOutputFolder = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets NamingFormat Property")> _
		Public Property [NamingFormat]() As String
			Get
				Return _NamingFormat
			End Get
			Set(ByVal Value As String)
				_NamingFormat = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets RecurseFolders Property")> _
		Public Property [RecurseFolders]() As Boolean
			Get
				Return _RecurseFolders
			End Get
			Set(ByVal Value As Boolean)
				_RecurseFolders = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets RenameBins Property")> _
		Public Property [RenameBins]() As Boolean
			Get
				Return _RenameBins
			End Get
			Set(ByVal Value As Boolean)
				_RenameBins = Value
			End Set
		End Property
		<System.ComponentModel.Browsable(True), System.ComponentModel.Category("Properties"), System.ComponentModel.Bindable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(""), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Returns/Sets ZipCompressionLevel Property")> _
		Public Property [ZipCompressionLevel]() As Integer
			Get
				Return _ZipCompressionLevel
			End Get
			Set(ByVal Value As Integer)
				_ZipCompressionLevel = Value
			End Set
		End Property
#End Region
#Region "Overrides"
		''' <summary>
		''' Overwrites each field in declaration order, passing the field's current value as the
		''' third argument. Setting a property before calling this therefore changes what is offered
		''' there.
		''' </summary>
		Public Overrides Sub LoadOptions()
			' CInt on the stored string "128" gives 128. A non-numeric stored string makes CInt
			' throw InvalidCastException, which stops the load and leaves the later fields
			' unchanged.
			Me._AudioBitrate = CInt(Config.GetXMLSetting("Options", "AudioBitrate", Me._AudioBitrate.ToString))
			' The enum goes through its number in both directions. With the default MP3, the
			' argument is "1", and a stored "2" comes back as WMA. The cast does not check the
			' number, so a stored 7 yields an enum value with no named member.
			Me._AudioEncoder = CType(CInt(Config.GetXMLSetting("Options", "AudioEncoder", CInt(Me._AudioEncoder).ToString)), defEncoder)
			' Boolean.ToString writes "True" or "False", which CBool reads back unchanged, so the
			' values survive a save and load round trip.
			Me._AutoCreateCueText = CBool(Config.GetXMLSetting("Options", "AutoCreateCueText", Me._AutoCreateCueText.ToString))
			Me._AutoRenameZip = CBool(Config.GetXMLSetting("Options", "AutoRenameZip", Me._AutoRenameZip.ToString))
			Me._DeleteOldFiles = CBool(Config.GetXMLSetting("Options", "DeleteOldFiles", Me._DeleteOldFiles.ToString))
			' String settings need no conversion and are assigned exactly as returned.
			Me._LastDiscNumber = Config.GetXMLSetting("Options", "LastDiscNumber", Me._LastDiscNumber)
			Me._LastOutputFolder = Config.GetXMLSetting("Options", "LastOutputFolder", Me._LastOutputFolder)
			Me._NamingFormat = Config.GetXMLSetting("Options", "NamingFormat", Me._NamingFormat)
			Me._RecurseFolders = CBool(Config.GetXMLSetting("Options", "RecurseFolders", Me._RecurseFolders.ToString))
			Me._RenameBins = CBool(Config.GetXMLSetting("Options", "RenameBins", Me._RenameBins.ToString))
			Me._ZipCompressionLevel = CInt(Config.GetXMLSetting("Options", "ZipCompressionLevel", Me._ZipCompressionLevel.ToString))
		End Sub
		''' <summary>
		''' Writes each field as text under the same section and key names that LoadOptions reads. A
		''' key renamed in only one of the two methods would stop round-tripping.
		''' </summary>
		Public Overrides Sub SaveOptions()
			Config.SaveXMLSetting("Options", "AudioBitrate", Me._AudioBitrate.ToString)
			' Saved as the numeric value, for example "1" for MP3, matching the CInt parse in
			' LoadOptions.
			Config.SaveXMLSetting("Options", "AudioEncoder", CInt(Me._AudioEncoder).ToString)
			Config.SaveXMLSetting("Options", "AutoCreateCueText", Me._AutoCreateCueText.ToString)
			Config.SaveXMLSetting("Options", "AutoRenameZip", Me._AutoRenameZip.ToString)
			Config.SaveXMLSetting("Options", "DeleteOldFiles", Me._DeleteOldFiles.ToString)
			Config.SaveXMLSetting("Options", "LastDiscNumber", Me._LastDiscNumber)
			Config.SaveXMLSetting("Options", "LastOutputFolder", Me._LastOutputFolder)
			Config.SaveXMLSetting("Options", "NamingFormat", Me._NamingFormat)
			Config.SaveXMLSetting("Options", "RecurseFolders", Me._RecurseFolders.ToString)
			Config.SaveXMLSetting("Options", "RenameBins", Me._RenameBins.ToString)
			' An out-of-range level is written as it stands, since nothing in this class limits
			' it.
			Config.SaveXMLSetting("Options", "ZipCompressionLevel", Me._ZipCompressionLevel.ToString)
		End Sub
#End Region

	End Class
End Namespace
