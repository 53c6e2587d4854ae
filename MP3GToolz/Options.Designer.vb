<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Options
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents bOK As System.Windows.Forms.Button
	Friend WithEvents bCancel As System.Windows.Forms.Button
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Options))
		Me.bOK = New System.Windows.Forms.Button
		Me.bCancel = New System.Windows.Forms.Button
		Me.pantop = New System.Windows.Forms.Panel
		Me.lAudio = New System.Windows.Forms.LinkLabel
		Me.lZip = New System.Windows.Forms.LinkLabel
		Me.lGeneral = New System.Windows.Forms.LinkLabel
		Me.Label1 = New System.Windows.Forms.Label
		Me.pnlProgram = New System.Windows.Forms.Panel
		Me.chkExplorer = New System.Windows.Forms.CheckBox
		Me.chkRecurse = New System.Windows.Forms.CheckBox
		Me.chkAutoRenameBin = New System.Windows.Forms.CheckBox
		Me.chkAutoCue = New System.Windows.Forms.CheckBox
		Me.chkLeaveFiles = New System.Windows.Forms.CheckBox
		Me.lnkHelpRename = New System.Windows.Forms.LinkLabel
		Me.TextBox1 = New System.Windows.Forms.TextBox
		Me.Label6 = New System.Windows.Forms.Label
		Me.chkAutoRename = New System.Windows.Forms.CheckBox
		Me.PictureBox1 = New System.Windows.Forms.PictureBox
		Me.pnlAudio = New System.Windows.Forms.Panel
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.lstCDGRip = New System.Windows.Forms.ListBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.cboBitrate = New System.Windows.Forms.ComboBox
		Me.cboEncoder = New System.Windows.Forms.ComboBox
		Me.pnlZip = New System.Windows.Forms.Panel
		Me.Label4 = New System.Windows.Forms.Label
		Me.cboZip = New System.Windows.Forms.ComboBox
		Me.lWebsite = New System.Windows.Forms.LinkLabel
		Me.pantop.SuspendLayout()
		Me.pnlProgram.SuspendLayout()
		Me.pnlAudio.SuspendLayout()
		Me.GroupBox1.SuspendLayout()
		Me.pnlZip.SuspendLayout()
		Me.SuspendLayout()
		'
		'bOK
		'
		Me.bOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.bOK.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.bOK.Location = New System.Drawing.Point(328, 328)
		Me.bOK.Name = "bOK"
		Me.bOK.TabIndex = 0
		Me.bOK.Text = "&OK"
		'
		'bCancel
		'
		Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.bCancel.Location = New System.Drawing.Point(412, 328)
		Me.bCancel.Name = "bCancel"
		Me.bCancel.TabIndex = 1
		Me.bCancel.Text = "&Cancel"
		'
		'pantop
		'
		Me.pantop.BackgroundImage = CType(resources.GetObject("pantop.BackgroundImage"), System.Drawing.Image)
		Me.pantop.Controls.Add(Me.lAudio)
		Me.pantop.Controls.Add(Me.lZip)
		Me.pantop.Controls.Add(Me.lGeneral)
		Me.pantop.Controls.Add(Me.Label1)
		Me.pantop.Dock = System.Windows.Forms.DockStyle.Top
		Me.pantop.Location = New System.Drawing.Point(0, 0)
		Me.pantop.Name = "pantop"
		Me.pantop.Size = New System.Drawing.Size(495, 60)
		Me.pantop.TabIndex = 30
		'
		'lAudio
		'
		Me.lAudio.AutoSize = True
		Me.lAudio.BackColor = System.Drawing.Color.Transparent
		Me.lAudio.Location = New System.Drawing.Point(196, 32)
		Me.lAudio.Name = "lAudio"
		Me.lAudio.Size = New System.Drawing.Size(123, 17)
		Me.lAudio.TabIndex = 4
		Me.lAudio.TabStop = True
		Me.lAudio.Text = "Audio Encoding/Ripping"
		'
		'lZip
		'
		Me.lZip.AutoSize = True
		Me.lZip.BackColor = System.Drawing.Color.Transparent
		Me.lZip.Location = New System.Drawing.Point(100, 32)
		Me.lZip.Name = "lZip"
		Me.lZip.Size = New System.Drawing.Size(87, 17)
		Me.lZip.TabIndex = 3
		Me.lZip.TabStop = True
		Me.lZip.Text = "Zip Compression"
		'
		'lGeneral
		'
		Me.lGeneral.AutoSize = True
		Me.lGeneral.BackColor = System.Drawing.Color.Transparent
		Me.lGeneral.Location = New System.Drawing.Point(40, 32)
		Me.lGeneral.Name = "lGeneral"
		Me.lGeneral.Size = New System.Drawing.Size(43, 17)
		Me.lGeneral.TabIndex = 2
		Me.lGeneral.TabStop = True
		Me.lGeneral.Text = "General"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.Color.Transparent
		Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.Color.Black
		Me.Label1.Location = New System.Drawing.Point(24, 8)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(48, 17)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Options"
		'
		'pnlProgram
		'
		Me.pnlProgram.BackColor = System.Drawing.Color.Transparent
		Me.pnlProgram.Controls.Add(Me.chkExplorer)
		Me.pnlProgram.Controls.Add(Me.chkRecurse)
		Me.pnlProgram.Controls.Add(Me.chkAutoRenameBin)
		Me.pnlProgram.Controls.Add(Me.chkAutoCue)
		Me.pnlProgram.Controls.Add(Me.chkLeaveFiles)
		Me.pnlProgram.Controls.Add(Me.lnkHelpRename)
		Me.pnlProgram.Controls.Add(Me.TextBox1)
		Me.pnlProgram.Controls.Add(Me.Label6)
		Me.pnlProgram.Controls.Add(Me.chkAutoRename)
		Me.pnlProgram.Location = New System.Drawing.Point(316, 64)
		Me.pnlProgram.Name = "pnlProgram"
		Me.pnlProgram.Size = New System.Drawing.Size(460, 248)
		Me.pnlProgram.TabIndex = 31
		'
		'chkExplorer
		'
		Me.chkExplorer.BackColor = System.Drawing.Color.Transparent
		Me.chkExplorer.Checked = True
		Me.chkExplorer.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkExplorer.Enabled = False
		Me.chkExplorer.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkExplorer.Location = New System.Drawing.Point(16, 200)
		Me.chkExplorer.Name = "chkExplorer"
		Me.chkExplorer.Size = New System.Drawing.Size(424, 24)
		Me.chkExplorer.TabIndex = 30
		Me.chkExplorer.Text = "Enable Explorer &Integration"
		'
		'chkRecurse
		'
		Me.chkRecurse.BackColor = System.Drawing.Color.Transparent
		Me.chkRecurse.Checked = True
		Me.chkRecurse.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkRecurse.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkRecurse.Location = New System.Drawing.Point(16, 100)
		Me.chkRecurse.Name = "chkRecurse"
		Me.chkRecurse.Size = New System.Drawing.Size(424, 24)
		Me.chkRecurse.TabIndex = 29
		Me.chkRecurse.Text = "Recurse &Folders"
		'
		'chkAutoRenameBin
		'
		Me.chkAutoRenameBin.BackColor = System.Drawing.Color.Transparent
		Me.chkAutoRenameBin.Checked = True
		Me.chkAutoRenameBin.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkAutoRenameBin.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkAutoRenameBin.Location = New System.Drawing.Point(16, 172)
		Me.chkAutoRenameBin.Name = "chkAutoRenameBin"
		Me.chkAutoRenameBin.Size = New System.Drawing.Size(424, 24)
		Me.chkAutoRenameBin.TabIndex = 28
		Me.chkAutoRenameBin.Text = "Rename Bin files during Auto-Rename before conversion"
		'
		'chkAutoCue
		'
		Me.chkAutoCue.BackColor = System.Drawing.Color.Transparent
		Me.chkAutoCue.Checked = True
		Me.chkAutoCue.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkAutoCue.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkAutoCue.Location = New System.Drawing.Point(16, 152)
		Me.chkAutoCue.Name = "chkAutoCue"
		Me.chkAutoCue.Size = New System.Drawing.Size(424, 16)
		Me.chkAutoCue.TabIndex = 27
		Me.chkAutoCue.Text = "A&utomatically create cue/text files after conversion."
		'
		'chkLeaveFiles
		'
		Me.chkLeaveFiles.BackColor = System.Drawing.Color.Transparent
		Me.chkLeaveFiles.Checked = True
		Me.chkLeaveFiles.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkLeaveFiles.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkLeaveFiles.Location = New System.Drawing.Point(16, 128)
		Me.chkLeaveFiles.Name = "chkLeaveFiles"
		Me.chkLeaveFiles.Size = New System.Drawing.Size(424, 16)
		Me.chkLeaveFiles.TabIndex = 26
		Me.chkLeaveFiles.Text = "&Delete the old files after processing"
		'
		'lnkHelpRename
		'
		Me.lnkHelpRename.ActiveLinkColor = System.Drawing.SystemColors.ControlText
		Me.lnkHelpRename.AutoSize = True
		Me.lnkHelpRename.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lnkHelpRename.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lnkHelpRename.Image = CType(resources.GetObject("lnkHelpRename.Image"), System.Drawing.Image)
		Me.lnkHelpRename.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lnkHelpRename.LinkColor = System.Drawing.SystemColors.ControlText
		Me.lnkHelpRename.Location = New System.Drawing.Point(336, 16)
		Me.lnkHelpRename.Name = "lnkHelpRename"
		Me.lnkHelpRename.Size = New System.Drawing.Size(105, 16)
		Me.lnkHelpRename.TabIndex = 25
		Me.lnkHelpRename.TabStop = True
		Me.lnkHelpRename.Text = "       &Help With This"
		Me.lnkHelpRename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.lnkHelpRename.VisitedLinkColor = System.Drawing.SystemColors.ControlText
		'
		'TextBox1
		'
		Me.TextBox1.ForeColor = System.Drawing.Color.Black
		Me.TextBox1.Location = New System.Drawing.Point(16, 36)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(424, 21)
		Me.TextBox1.TabIndex = 24
		Me.TextBox1.Text = "DISC-TRACK ARTIST - TITLE"
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label6.Location = New System.Drawing.Point(16, 16)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(157, 17)
		Me.Label6.TabIndex = 23
		Me.Label6.Text = "Auto-Rename &Naming Format:"
		Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'chkAutoRename
		'
		Me.chkAutoRename.BackColor = System.Drawing.Color.Transparent
		Me.chkAutoRename.Checked = True
		Me.chkAutoRename.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkAutoRename.ForeColor = System.Drawing.SystemColors.ControlText
		Me.chkAutoRename.Location = New System.Drawing.Point(16, 76)
		Me.chkAutoRename.Name = "chkAutoRename"
		Me.chkAutoRename.Size = New System.Drawing.Size(424, 24)
		Me.chkAutoRename.TabIndex = 22
		Me.chkAutoRename.Text = "&Auto-Rename Zip files (Requires Internet Access)"
		'
		'PictureBox1
		'
		Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
		Me.PictureBox1.Location = New System.Drawing.Point(-8, 314)
		Me.PictureBox1.Name = "PictureBox1"
		Me.PictureBox1.Size = New System.Drawing.Size(685, 2)
		Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.PictureBox1.TabIndex = 32
		Me.PictureBox1.TabStop = False
		'
		'pnlAudio
		'
		Me.pnlAudio.BackColor = System.Drawing.Color.Transparent
		Me.pnlAudio.Controls.Add(Me.GroupBox1)
		Me.pnlAudio.Controls.Add(Me.Label3)
		Me.pnlAudio.Controls.Add(Me.Label2)
		Me.pnlAudio.Controls.Add(Me.cboBitrate)
		Me.pnlAudio.Controls.Add(Me.cboEncoder)
		Me.pnlAudio.Location = New System.Drawing.Point(172, 64)
		Me.pnlAudio.Name = "pnlAudio"
		Me.pnlAudio.Size = New System.Drawing.Size(460, 248)
		Me.pnlAudio.TabIndex = 33
		Me.pnlAudio.Visible = False
		'
		'GroupBox1
		'
		Me.GroupBox1.Controls.Add(Me.lstCDGRip)
		Me.GroupBox1.Location = New System.Drawing.Point(28, 120)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(416, 116)
		Me.GroupBox1.TabIndex = 26
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "CD+G Ripping Drive Information"
		'
		'lstCDGRip
		'
		Me.lstCDGRip.Location = New System.Drawing.Point(12, 20)
		Me.lstCDGRip.Name = "lstCDGRip"
		Me.lstCDGRip.Size = New System.Drawing.Size(392, 82)
		Me.lstCDGRip.TabIndex = 0
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(28, 64)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(113, 17)
		Me.Label3.TabIndex = 25
		Me.Label3.Text = "Bitrate To Encode To:"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(28, 16)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(80, 17)
		Me.Label2.TabIndex = 24
		Me.Label2.Text = "Audio Encoder:"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'cboBitrate
		'
		Me.cboBitrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboBitrate.Items.AddRange(New Object() {"064 Kbps, FM Radio Quality Audio", "096 Kbps, Near CD Quality Audio", "112 Kbps, Near CD Quality Audio", "128 Kbps, CD Quality Audio", "160 Kbps, Near CD Transparent Audio", "192 Kbps, Near CD Transparent Audio", "224 Kbps, Near CD Transparent Audio", "256 Kbps, Near CD Transparent Audio", "320 Kbps, Near CD Transparent Audio"})
		Me.cboBitrate.Location = New System.Drawing.Point(28, 84)
		Me.cboBitrate.Name = "cboBitrate"
		Me.cboBitrate.Size = New System.Drawing.Size(228, 21)
		Me.cboBitrate.TabIndex = 1
		'
		'cboEncoder
		'
		Me.cboEncoder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboEncoder.Items.AddRange(New Object() {"MP3 (Mpeg Layer 3)", "OGG (Ogg Vorbis)"})
		Me.cboEncoder.Location = New System.Drawing.Point(28, 36)
		Me.cboEncoder.Name = "cboEncoder"
		Me.cboEncoder.Size = New System.Drawing.Size(228, 21)
		Me.cboEncoder.TabIndex = 0
		'
		'pnlZip
		'
		Me.pnlZip.BackColor = System.Drawing.Color.Transparent
		Me.pnlZip.Controls.Add(Me.Label4)
		Me.pnlZip.Controls.Add(Me.cboZip)
		Me.pnlZip.Location = New System.Drawing.Point(8, 76)
		Me.pnlZip.Name = "pnlZip"
		Me.pnlZip.Size = New System.Drawing.Size(275, 81)
		Me.pnlZip.TabIndex = 34
		Me.pnlZip.Visible = False
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(28, 16)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(120, 17)
		Me.Label4.TabIndex = 27
		Me.Label4.Text = "Zip Compression Level:"
		Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'cboZip
		'
		Me.cboZip.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboZip.Items.AddRange(New Object() {"0 - No Compression", "1", "2", "3", "4", "5 - Default Compression", "6", "7", "8", "9 - Maximum Compression"})
		Me.cboZip.Location = New System.Drawing.Point(28, 36)
		Me.cboZip.Name = "cboZip"
		Me.cboZip.Size = New System.Drawing.Size(228, 21)
		Me.cboZip.TabIndex = 26
		'
		'lWebsite
		'
		Me.lWebsite.AutoSize = True
		Me.lWebsite.Location = New System.Drawing.Point(16, 328)
		Me.lWebsite.Name = "lWebsite"
		Me.lWebsite.Size = New System.Drawing.Size(179, 17)
		Me.lWebsite.TabIndex = 35
		Me.lWebsite.TabStop = True
		Me.lWebsite.Text = "http://www.karaoke-tools.example/"
		'
		'Options
		'
		Me.AcceptButton = Me.bOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
		Me.CancelButton = Me.bCancel
		Me.ClientSize = New System.Drawing.Size(495, 358)
		Me.Controls.Add(Me.pnlProgram)
		Me.Controls.Add(Me.pnlAudio)
		Me.Controls.Add(Me.lWebsite)
		Me.Controls.Add(Me.pnlZip)
		Me.Controls.Add(Me.PictureBox1)
		Me.Controls.Add(Me.pantop)
		Me.Controls.Add(Me.bCancel)
		Me.Controls.Add(Me.bOK)
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Options"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "MP3+G Toolz .NET Options"
		Me.pantop.ResumeLayout(False)
		Me.pnlProgram.ResumeLayout(False)
		Me.pnlAudio.ResumeLayout(False)
		Me.GroupBox1.ResumeLayout(False)
		Me.pnlZip.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents pantop As System.Windows.Forms.Panel
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents pnlProgram As System.Windows.Forms.Panel
	Friend WithEvents chkRecurse As System.Windows.Forms.CheckBox
	Friend WithEvents chkAutoRenameBin As System.Windows.Forms.CheckBox
	Friend WithEvents chkAutoCue As System.Windows.Forms.CheckBox
	Friend WithEvents chkLeaveFiles As System.Windows.Forms.CheckBox
	Friend WithEvents lnkHelpRename As System.Windows.Forms.LinkLabel
	Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents chkAutoRename As System.Windows.Forms.CheckBox
	Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
	Friend WithEvents pnlAudio As System.Windows.Forms.Panel
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents cboBitrate As System.Windows.Forms.ComboBox
	Friend WithEvents cboEncoder As System.Windows.Forms.ComboBox
	Friend WithEvents pnlZip As System.Windows.Forms.Panel
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents cboZip As System.Windows.Forms.ComboBox
	Friend WithEvents lAudio As System.Windows.Forms.LinkLabel
	Friend WithEvents lZip As System.Windows.Forms.LinkLabel
	Friend WithEvents lGeneral As System.Windows.Forms.LinkLabel
	Friend WithEvents chkExplorer As System.Windows.Forms.CheckBox
	Friend WithEvents lWebsite As System.Windows.Forms.LinkLabel
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents lstCDGRip As System.Windows.Forms.ListBox

End Class
