Namespace ConfigOptions

	''' <summary>
	''' Base of an options class: it reads and writes its settings through Config.
	''' </summary>
	Public MustInherit Class OptionsCore
		Public MustOverride Sub LoadOptions()
		Public MustOverride Sub SaveOptions()
	End Class

	''' <summary>
	''' The settings store: one XML file per user, &lt;Settings&gt;&lt;section&gt;&lt;key&gt;value&lt;/key&gt;...,
	''' read on every get and written on every save, so other instances see saved values at once.
	''' </summary>
	Public Class Config

		Public Shared FileName As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MP3GToolz", "MP3GToolz.xml")

		Public Shared Function GetXMLSetting(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
			Dim node As Xml.XmlNode = Load().DocumentElement.SelectSingleNode(section & "/" & key)
			If node Is Nothing Then Return defaultValue
			Return node.InnerText
		End Function

		Public Shared Sub SaveXMLSetting(ByVal section As String, ByVal key As String, ByVal value As String)
			Dim doc As Xml.XmlDocument = Load()
			Dim sect As Xml.XmlNode = doc.DocumentElement.SelectSingleNode(section)
			If sect Is Nothing Then sect = doc.DocumentElement.AppendChild(doc.CreateElement(section))
			Dim node As Xml.XmlNode = sect.SelectSingleNode(key)
			If node Is Nothing Then node = sect.AppendChild(doc.CreateElement(key))
			node.InnerText = value
			IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
			doc.Save(FileName)
		End Sub

		Private Shared Function Load() As Xml.XmlDocument
			Dim doc As New Xml.XmlDocument
			If IO.File.Exists(FileName) Then doc.Load(FileName) Else doc.AppendChild(doc.CreateElement("Settings"))
			Return doc
		End Function

	End Class
End Namespace
