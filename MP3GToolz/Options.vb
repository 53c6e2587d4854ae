' Presents a settings dialog whose link labels switch among three panels (program, audio, zip),
' fills its controls from a ToolzOptions object on load and writes them back on OK. Options_Load
' shows the program panel, sets default combo selections, then lets LoadOptions override them with
' stored values. SaveOptions reloads the stored options, overwrites the fields this form shows,
' saves them, then rewrites the folder shell command in the registry by unregistering before
' registering. Opening the audio panel queries the CD drives through the BASS library on every
' click and lists what each drive can read.
Imports Microsoft.Win32

Public Class Options
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' Hides all three panels, so none of them is shown.
	''' </summary>
	Private Sub lRenaming_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
		pnlProgram.Visible = False
		pnlAudio.Visible = False
		pnlZip.Visible = False
	End Sub

	''' <summary>
	''' Shows only the program panel and places it below the top strip: left edge at 5, as wide as
	''' the client area, top 5 pixels under pantop. Options_Load calls this with Nothing as the
	''' event args, which the body never reads.
	''' </summary>
	Private Sub lGeneral_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lGeneral.LinkClicked
		pnlProgram.Visible = True
		pnlAudio.Visible = False
		pnlZip.Visible = False

		pnlProgram.Left = 5
		pnlProgram.Width = ClientSize.Width
		pnlProgram.Top = pantop.Height + 5
	End Sub

	Private Sub lZip_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lZip.LinkClicked
		pnlProgram.Visible = False
		pnlAudio.Visible = False
		pnlZip.Visible = True

		pnlZip.Left = 5
		pnlZip.Width = ClientSize.Width
		pnlZip.Top = pantop.Height + 5
	End Sub

	''' <summary>
	''' Besides showing the audio panel, this rescans the drives on every click; the scan runs on
	''' the UI thread, so the wait cursor covers it.
	''' </summary>
	Private Sub lAudio_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lAudio.LinkClicked
		pnlProgram.Visible = False
		pnlAudio.Visible = True
		pnlZip.Visible = False

		pnlAudio.Left = 5
		pnlAudio.Width = ClientSize.Width
		pnlAudio.Top = pantop.Height + 5

		Cursor = Cursors.WaitCursor
		LoadCDGDriveInformation()
		Cursor = Cursors.Default
	End Sub

	Private Sub lWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lWebsite.LinkClicked
		System.Diagnostics.Process.Start("http://www.karaoke-tools.example/")
	End Sub

	''' <summary>
	''' Setting DialogResult lets the caller of ShowDialog see Cancel; nothing is saved.
	''' </summary>
	Private Sub bCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
		DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub

	''' <summary>
	''' Disabling OK and pumping messages lets the wait cursor and the disabled button be drawn
	''' before the blocking save; DialogResult OK is set only after SaveOptions returns.
	''' </summary>
	Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
		Cursor = Cursors.WaitCursor
		bOK.Enabled = False
		Application.DoEvents()
		SaveOptions()
		Cursor = Cursors.Default
		Application.DoEvents()
		DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub

	Private Sub lnkHelpRename_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHelpRename.LinkClicked
		Dim strInfo As String = "Artist = ARTIST" & vbCrLf & "Title = TITLE" & vbCrLf & "Disc Number = DISC" & vbCrLf & "Track Number = TRACK" & vbCrLf & vbCrLf & "Recommended Format: " & vbCrLf & "DISC-TRACK ARTIST - TITLE"
		MsgBox(strInfo, MsgBoxStyle.OkOnly, "MP3+G Toolz .NET - Renaming Help")
	End Sub

	Private Sub Options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		lGeneral_LinkClicked(sender, Nothing)

		' These defaults give each combo a selection even when no stored value matches an item;
		' each index must exist in the designer's item list, or the assignment throws.
		cboZip.SelectedIndex = 9
		cboEncoder.SelectedIndex = 0
		cboBitrate.SelectedIndex = 3

		LoadOptions()
	End Sub

	Public Sub LoadOptions()
		' A fresh ToolzOptions is loaded here and again in SaveOptions; the form keeps no shared
		' instance between them.
		Dim ToolzOptions As New MP3GToolz4.Utilities.ConfigOptions.ToolzOptions
		ToolzOptions.LoadOptions()

		Dim intLoop As Integer
		Dim intLoop2 As Integer

		chkExplorer.Visible = False
		chkAutoRename.Checked = ToolzOptions.AutoRenameZip
		chkRecurse.Checked = ToolzOptions.RecurseFolders
		chkAutoRenameBin.Checked = ToolzOptions.RenameBins
		chkLeaveFiles.Checked = ToolzOptions.DeleteOldFiles
		chkAutoCue.Checked = ToolzOptions.AutoCreateCueText
		TextBox1.Text = ToolzOptions.NamingFormat

		' Items are matched on their first three characters, trimmed, against the encoder enum's
		' name, so an item starting "MP3" matches defEncoder.MP3. If nothing matches, index 0 from
		' Options_Load stays.
		For intLoop = 0 To cboEncoder.Items.Count - 1
			If CType(cboEncoder.Items(intLoop), String).Substring(0, 3).Trim = ToolzOptions.AudioEncoder.ToString().Trim Then
				cboEncoder.SelectedIndex = intLoop
				Exit For
			End If
		Next

		' Leading zeros are stripped from the three-character prefix, so an item starting "064"
		' compares as "64" with a stored bitrate of 64. If nothing matches, index 3 stays.
		For intLoop2 = 0 To cboBitrate.Items.Count - 1
			If CType(cboBitrate.Items(intLoop2), String).Substring(0, 3).Trim.TrimStart("0"c) = ToolzOptions.AudioBitrate.ToString().Trim Then
				cboBitrate.SelectedIndex = intLoop2
				Exit For
			End If
		Next

		' The stored level is used directly as an index, so it must lie within the zip list's
		' range.
		cboZip.SelectedIndex = ToolzOptions.ZipCompressionLevel

		ToolzOptions = Nothing
	End Sub

	Public Sub SaveOptions()
		' Loading first keeps any stored settings this form does not show; only the fields below
		' are overwritten.
		Dim Options As New MP3GToolz4.Utilities.ConfigOptions.ToolzOptions
		Options.LoadOptions()

		Options.AutoRenameZip = chkAutoRename.Checked
		Options.RecurseFolders = chkRecurse.Checked
		Options.RenameBins = chkAutoRenameBin.Checked
		Options.AutoCreateCueText = chkAutoCue.Checked
		Options.DeleteOldFiles = chkLeaveFiles.Checked
		Options.NamingFormat = TextBox1.Text

		' Only the OGG, MP3 and WMA prefixes map to an encoder; any other prefix leaves the loaded
		' value unchanged.
		Select Case cboEncoder.Text.Substring(0, 3)
			Case "OGG"
				Options.AudioEncoder = MP3GToolz4.Utilities.ConfigOptions.ToolzOptions.defEncoder.OGG
			Case "MP3"
				Options.AudioEncoder = MP3GToolz4.Utilities.ConfigOptions.ToolzOptions.defEncoder.MP3
			Case "WMA"
				Options.AudioEncoder = MP3GToolz4.Utilities.ConfigOptions.ToolzOptions.defEncoder.WMA
		End Select

		' After trimming, the first three characters must parse as an integer: "064" gives 64,
		' which LoadOptions later matches by stripping zeros.
		Options.AudioBitrate = CType(cboBitrate.Text.Substring(0, 3).Trim, Integer)
		Options.ZipCompressionLevel = cboZip.SelectedIndex
		Options.SaveOptions()
		Options = Nothing
		' Unregistering first removes the older shell entries and the current one, so registering
		' afterwards leaves a single command holding the current executable path.
		UnregisterExtensions()
		RegisterExtensions()
	End Sub

	Public Sub RegisterExtensions()
		Dim f As New ZenviMex.AppBlocks.WindowsForms.File
		' Element 0 of the command-line args is the running program's path; its folder is joined
		' with MP3GToolz.exe below.
		Dim strArgs() As String = System.Environment.GetCommandLineArgs

		' Any exception raised in this block, such as denied write access to the classes root, is
		' swallowed, so SaveOptions still finishes and the dialog closes.
		Try
			Dim clsRoot As RegistryKey = Registry.ClassesRoot
			Dim clsFolders As RegistryKey = clsRoot.OpenSubKey("Folder\\Shell", True)
			Dim clsMPZTToolz As RegistryKey = clsFolders.CreateSubKey("MP3+G Toolz .NET 4\\command")
			Dim srzToolz As RegistryKey = Nothing

			' The key's default value becomes the quoted exe path, then /Folder, then a quoted %l,
			' which the shell replaces with the clicked folder's path.
			clsMPZTToolz.SetValue("", """" & f.GetPath(strArgs(0)) & "MP3GToolz.exe"" /Folder ""%l""")

			clsFolders.Close()
			clsMPZTToolz.Close()
			clsRoot.Close()
			clsFolders.Close()
			clsMPZTToolz.Close()
			srzToolz.Close()
		Catch ex As Exception
		End Try
	End Sub

	Public Sub UnregisterExtensions()
		Try
			Dim clsRoot As Microsoft.Win32.RegistryKey = Registry.ClassesRoot

			' An absent key is passed over, so each old entry is removed whatever else is missing. The
			' current entry is deleted in its own block so it does not depend on these.
			clsRoot.DeleteSubKeyTree("Folder\\shell\\Bin2Mp3G", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\\Bin2Zip", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\\CreateCue", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\\Mp3G2Bin", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\\Mp3G2Zip", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\\Mp3GUnzipFolder", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\\Zip2Bin", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\\ZipRename", False)
			clsRoot.DeleteSubKeyTree("Folder\\shell\MP3+G Toolz .NET", False)

			clsRoot.Close()
		Catch ex As Exception
		End Try

		Try
			Dim clsRoot As Microsoft.Win32.RegistryKey = Registry.ClassesRoot
			Dim sr As RegistryKey
			Dim result As String

			' Called without the ignore flag, so an absent key throws and skips the rest of this
			' block, including the .zip cleanup.
			clsRoot.DeleteSubKeyTree("Folder\\shell\\MP3+G Toolz .NET 4")

			clsRoot.Close()
			clsRoot.Close()

			clsRoot = Registry.ClassesRoot
			' The default value of .zip names its file type, and that type's shell\play verb is
			' removed; if the .zip key is absent, sr is Nothing and the resulting exception is
			' swallowed.
			sr = clsRoot.OpenSubKey(".zip")
			result = CType(sr.GetValue("", ""), String)
			If result <> "" Then clsRoot.DeleteSubKeyTree(result & "\\shell\\play")
			clsRoot.Close()
			sr.Close()

		Catch ex As Exception
		End Try
	End Sub


	' Function:			Load CD+G Drives Information
	' Purpose:			To load the attachable CD+G ripping drives into the
	'					list box for the user to introspect.
	Private Sub LoadCDGDriveInformation()
		Dim Bass1 As New Un4seen.BassLib21.Bass
		Dim BassWma1 As New Un4seen.BassLib21.BassWMA
		Dim BASS_CD1 As New Un4seen.BassLib21.BassCD
		Dim mResult As Un4seen.BassLib21.Bass.BassBool
		Dim sDriveLetter As String
		Dim sDriveName As String
		Dim cdInfo As Un4seen.BassLib21.BassCD.BASS_CD_INFO
		Dim strReadCDG As String = ""
		Dim strReadInterlace As String = ""
		Dim sDescription As IntPtr
		Dim intLoop As Integer

		' Initialises the default output device at 44100 Hz with this window as owner; a failure
		' is only shown in a message box and the drive scan still runs.
		mResult = Bass1.BASS_Init(0, 44100, 0, Me.Handle.ToInt32, 0)

		If mResult = False Then
			MsgBox(Bass1.BASS_GetErrorDescription(Bass1.BASS_ErrorGetCode), MsgBoxStyle.OkOnly)
		End If


		mResult = Bass1.BASS_Start()

		If mResult = False Then
			MsgBox(Bass1.BASS_GetErrorDescription(Bass1.BASS_ErrorGetCode), MsgBoxStyle.OkOnly)
		End If

		lstCDGRip.Items.Clear()
		' At most 26 drive indices are tried, and the loop stops at the first index that yields an
		' empty drive letter, so indices after that gap are never examined.
		For intLoop = 0 To 25
			sDriveLetter = BASS_CD1.GetDriveLetter(Un4seen.BassLib21.BassCD.BASS_CD_GetDriveLetter(intLoop))
			If sDriveLetter = "" Then
				Exit For
			End If
			sDescription = Un4seen.BassLib21.BassCD.BASS_CD_GetDriveDescription(intLoop)
			sDriveName = Runtime.InteropServices.Marshal.PtrToStringAnsi(sDescription)

			'this getting the CD Info of the Drive
			cdInfo = New Un4seen.BassLib21.BassCD.BASS_CD_INFO
			' The struct's size field is filled with its marshalled size before the info query.
			cdInfo.size = Runtime.InteropServices.Marshal.SizeOf(cdInfo)
			Un4seen.BassLib21.BassCD.BASS_CD_GetInfo(intLoop, cdInfo)
			' Each drive adds three list lines: its letter and name, then one result per tested
			' rwflags bit, the first bit driving "Read CD+G" and the second the interlaced line.
			If (cdInfo.rwflags And &H4000000) <> 0 Then
				strReadCDG = "True"
			Else
				strReadCDG = "False"
			End If
			If (cdInfo.rwflags And &H8000000) <> 0 Then
				strReadInterlace = "True"
			Else
				strReadInterlace = "False"
			End If
			lstCDGRip.Items.Add(sDriveLetter & " " & sDriveName)
			lstCDGRip.Items.Add("    Read CD+G: " & strReadCDG.ToString)
			lstCDGRip.Items.Add("    Read CD+G (Interlaced): " & strReadInterlace.ToString)
			cdInfo = New Un4seen.BassLib21.BassCD.BASS_CD_INFO
		Next
		mResult = Bass1.BASS_Stop()
		If mResult = False Then
			MsgBox(Bass1.BASS_GetErrorDescription(Bass1.BASS_ErrorGetCode), MsgBoxStyle.OkOnly)
		End If
		mResult = Bass1.BASS_Free()
		If mResult = False Then
			MsgBox(Bass1.BASS_GetErrorDescription(Bass1.BASS_ErrorGetCode), MsgBoxStyle.OkOnly)
		End If
		' The placeholder line is added only when the loop found no drive.
		If lstCDGRip.Items.Count = 0 Then
			lstCDGRip.Items.Add("No drives detected")
		End If
	End Sub

	Private Sub lstCDGRip_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCDGRip.SelectedIndexChanged
		' Clearing the selection on every change makes the list display-only; setting -1 when
		' nothing is selected changes nothing, so this does not loop.
		lstCDGRip.SelectedIndex = -1
	End Sub
End Class
