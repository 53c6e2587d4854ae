Partial Class MP3GToolz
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents bStart As System.Windows.Forms.Button
    Friend WithEvents lVersion As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents bOptions As System.Windows.Forms.Button
    Friend WithEvents bAbout As System.Windows.Forms.Button
    Friend WithEvents lnkWebsite As System.Windows.Forms.LinkLabel
    Friend WithEvents pMain As System.Windows.Forms.Panel
    Friend WithEvents lPath As System.Windows.Forms.Label
    Friend WithEvents bHelp As System.Windows.Forms.Button
    Friend WithEvents pBackground As System.Windows.Forms.Panel
    Friend WithEvents lWhat As System.Windows.Forms.Label
    Friend WithEvents pStatus As System.Windows.Forms.Panel
    Friend WithEvents pStatTop As System.Windows.Forms.Panel
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lElapsed As System.Windows.Forms.Label
    Friend WithEvents lProgressTot As System.Windows.Forms.Label
    Friend WithEvents lProgressitem As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lTemp As System.Windows.Forms.Label
    Friend WithEvents lHeader As System.Windows.Forms.Label
    Friend WithEvents lDescription As System.Windows.Forms.Label
    Friend WithEvents lSpeed As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pPlay As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents bPlay As System.Windows.Forms.Button
    Friend WithEvents bStop As System.Windows.Forms.Button
    Friend WithEvents tbVolume As System.Windows.Forms.TrackBar
    Friend WithEvents lTime As System.Windows.Forms.Label
    Friend WithEvents lPlayer As System.Windows.Forms.Label
    Friend WithEvents lnkEqReset As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkKeyReset As System.Windows.Forms.LinkLabel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbKey As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ06 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ07 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ08 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ09 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ10 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ03 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ04 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ01 As System.Windows.Forms.TrackBar
    Friend WithEvents tbEQ02 As System.Windows.Forms.TrackBar
    Friend WithEvents pEQ As System.Windows.Forms.Panel
    Friend WithEvents PicAd As System.Windows.Forms.PictureBox
    Friend WithEvents tbEQ05 As System.Windows.Forms.TrackBar
    Friend WithEvents PicAd3 As System.Windows.Forms.PictureBox
    Friend WithEvents lDesc As System.Windows.Forms.Label
    Friend WithEvents pQuickHelp As System.Windows.Forms.PictureBox
    Friend WithEvents PicAd4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MP3GToolz))
        Me.pBackground = New System.Windows.Forms.Panel()
        Me.pQuickHelp = New System.Windows.Forms.PictureBox()
        Me.PicAd4 = New System.Windows.Forms.PictureBox()
        Me.lnkWebsite = New System.Windows.Forms.LinkLabel()
        Me.pMain = New System.Windows.Forms.Panel()
        Me.PicAd = New System.Windows.Forms.PictureBox()
        Me.lWhat = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.lPath = New System.Windows.Forms.Label()
        Me.lVersion = New System.Windows.Forms.Label()
        Me.lDesc = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.bCancel = New System.Windows.Forms.Button()
        Me.bStart = New System.Windows.Forms.Button()
        Me.bOptions = New System.Windows.Forms.Button()
        Me.bAbout = New System.Windows.Forms.Button()
        Me.bHelp = New System.Windows.Forms.Button()
        Me.pStatus = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lSpeed = New System.Windows.Forms.Label()
        Me.lTemp = New System.Windows.Forms.Label()
        Me.lProgressitem = New System.Windows.Forms.Label()
        Me.lProgressTot = New System.Windows.Forms.Label()
        Me.lElapsed = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pStatTop = New System.Windows.Forms.Panel()
        Me.lDescription = New System.Windows.Forms.Label()
        Me.lHeader = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.pPlay = New System.Windows.Forms.Panel()
        Me.PicAd3 = New System.Windows.Forms.PictureBox()
        Me.pEQ = New System.Windows.Forms.Panel()
        Me.lnkEqReset = New System.Windows.Forms.LinkLabel()
        Me.lnkKeyReset = New System.Windows.Forms.LinkLabel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbKey = New System.Windows.Forms.TrackBar()
        Me.tbEQ06 = New System.Windows.Forms.TrackBar()
        Me.tbEQ07 = New System.Windows.Forms.TrackBar()
        Me.tbEQ08 = New System.Windows.Forms.TrackBar()
        Me.tbEQ09 = New System.Windows.Forms.TrackBar()
        Me.tbEQ10 = New System.Windows.Forms.TrackBar()
        Me.tbEQ05 = New System.Windows.Forms.TrackBar()
        Me.tbEQ03 = New System.Windows.Forms.TrackBar()
        Me.tbEQ04 = New System.Windows.Forms.TrackBar()
        Me.tbEQ01 = New System.Windows.Forms.TrackBar()
        Me.tbEQ02 = New System.Windows.Forms.TrackBar()
        Me.bStop = New System.Windows.Forms.Button()
        Me.bPlay = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbVolume = New System.Windows.Forms.TrackBar()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lTime = New System.Windows.Forms.Label()
        Me.lPlayer = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label6 = New System.Windows.Forms.Label()
        Me.pBackground.SuspendLayout()
        Me.pMain.SuspendLayout()
        Me.pStatus.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pStatTop.SuspendLayout()
        Me.pPlay.SuspendLayout()
        Me.pEQ.SuspendLayout()
        CType(Me.tbKey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ06, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ07, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ08, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ09, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ05, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ03, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ04, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ01, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbEQ02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pBackground
        '
        Me.pBackground.BackColor = System.Drawing.Color.Transparent
        Me.pBackground.BackgroundImage = CType(resources.GetObject("pBackground.BackgroundImage"), System.Drawing.Image)
        Me.pBackground.Controls.Add(Me.pQuickHelp)
        Me.pBackground.Controls.Add(Me.PicAd4)
        Me.pBackground.Controls.Add(Me.lnkWebsite)
        Me.pBackground.Controls.Add(Me.pMain)
        Me.pBackground.Controls.Add(Me.lPath)
        Me.pBackground.Controls.Add(Me.lVersion)
        Me.pBackground.Controls.Add(Me.lDesc)
        Me.pBackground.Dock = System.Windows.Forms.DockStyle.Top
        Me.pBackground.Location = New System.Drawing.Point(0, 0)
        Me.pBackground.Name = "pBackground"
        Me.pBackground.Size = New System.Drawing.Size(614, 360)
        Me.pBackground.TabIndex = 0
        '
        'pQuickHelp
        '
        Me.pQuickHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pQuickHelp.Image = CType(resources.GetObject("pQuickHelp.Image"), System.Drawing.Image)
        Me.pQuickHelp.Location = New System.Drawing.Point(240, 336)
        Me.pQuickHelp.Name = "pQuickHelp"
        Me.pQuickHelp.Size = New System.Drawing.Size(59, 14)
        Me.pQuickHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pQuickHelp.TabIndex = 8
        Me.pQuickHelp.TabStop = False
        Me.pQuickHelp.Visible = False
        '
        'PicAd4
        '
        Me.PicAd4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PicAd4.Image = CType(resources.GetObject("PicAd4.Image"), System.Drawing.Image)
        Me.PicAd4.Location = New System.Drawing.Point(300, 292)
        Me.PicAd4.Name = "PicAd4"
        Me.PicAd4.Size = New System.Drawing.Size(275, 62)
        Me.PicAd4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PicAd4.TabIndex = 7
        Me.PicAd4.TabStop = False
        Me.PicAd4.Tag = "http://www.vendor.example/"
        Me.ToolTip1.SetToolTip(Me.PicAd4, "Get Karaoke-Go-Round Now! Click Here To Go To The Website")
        '
        'lnkWebsite
        '
        Me.lnkWebsite.AutoSize = True
        Me.lnkWebsite.BackColor = System.Drawing.Color.Transparent
        Me.lnkWebsite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lnkWebsite.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkWebsite.Location = New System.Drawing.Point(428, 32)
        Me.lnkWebsite.Name = "lnkWebsite"
        Me.lnkWebsite.Size = New System.Drawing.Size(179, 17)
        Me.lnkWebsite.TabIndex = 5
        Me.lnkWebsite.TabStop = True
        Me.lnkWebsite.Text = "http://www.vendor.example/"
        '
        'pMain
        '
        Me.pMain.BackColor = System.Drawing.Color.Transparent
        Me.pMain.Controls.Add(Me.PicAd)
        Me.pMain.Controls.Add(Me.lWhat)
        Me.pMain.Controls.Add(Me.ListBox1)
        Me.pMain.Location = New System.Drawing.Point(316, 44)
        Me.pMain.Name = "pMain"
        Me.pMain.Size = New System.Drawing.Size(288, 308)
        Me.pMain.TabIndex = 4
        '
        'PicAd
        '
        Me.PicAd.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PicAd.Image = CType(resources.GetObject("PicAd.Image"), System.Drawing.Image)
        Me.PicAd.Location = New System.Drawing.Point(8, 244)
        Me.PicAd.Name = "PicAd"
        Me.PicAd.Size = New System.Drawing.Size(275, 62)
        Me.PicAd.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PicAd.TabIndex = 6
        Me.PicAd.TabStop = False
        Me.PicAd.Tag = "http://www.vendor.example/"
        Me.ToolTip1.SetToolTip(Me.PicAd, "Get Karaoke-Go-Round Now! Click Here To Go To The Website")
        '
        'lWhat
        '
        Me.lWhat.AutoSize = True
        Me.lWhat.BackColor = System.Drawing.Color.Transparent
        Me.lWhat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lWhat.ForeColor = System.Drawing.Color.Black
        Me.lWhat.Location = New System.Drawing.Point(8, 4)
        Me.lWhat.Name = "lWhat"
        Me.lWhat.Size = New System.Drawing.Size(147, 17)
        Me.lWhat.TabIndex = 5
        Me.lWhat.Text = "What do you want to do?"
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.IntegralHeight = False
        Me.ListBox1.ItemHeight = 16
        Me.ListBox1.Location = New System.Drawing.Point(8, 24)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(276, 216)
        Me.ListBox1.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.ListBox1, "Select The Action You Would Like To Perform")
        '
        'lPath
        '
        Me.lPath.AutoSize = True
        Me.lPath.BackColor = System.Drawing.Color.Transparent
        Me.lPath.ForeColor = System.Drawing.Color.Red
        Me.lPath.Location = New System.Drawing.Point(576, 8)
        Me.lPath.Name = "lPath"
        Me.lPath.Size = New System.Drawing.Size(26, 17)
        Me.lPath.TabIndex = 2
        Me.lPath.Text = "Path"
        Me.lPath.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lVersion
        '
        Me.lVersion.AutoSize = True
        Me.lVersion.BackColor = System.Drawing.Color.Transparent
        Me.lVersion.ForeColor = System.Drawing.Color.Black
        Me.lVersion.Location = New System.Drawing.Point(52, 196)
        Me.lVersion.Name = "lVersion"
        Me.lVersion.Size = New System.Drawing.Size(80, 17)
        Me.lVersion.TabIndex = 1
        Me.lVersion.Text = "Version 4.0.0.0"
        '
        'lDesc
        '
        Me.lDesc.BackColor = System.Drawing.Color.Transparent
        Me.lDesc.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lDesc.ForeColor = System.Drawing.Color.Black
        Me.lDesc.Location = New System.Drawing.Point(304, 56)
        Me.lDesc.Name = "lDesc"
        Me.lDesc.Size = New System.Drawing.Size(304, 300)
        Me.lDesc.TabIndex = 6
        Me.lDesc.Text = "Label6"
        Me.lDesc.UseMnemonic = False
        Me.lDesc.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 360)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(685, 2)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'bCancel
        '
        Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bCancel.Location = New System.Drawing.Point(520, 372)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(80, 26)
        Me.bCancel.TabIndex = 3
        Me.bCancel.Text = "E&xit"
        '
        'bStart
        '
        Me.bStart.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bStart.Location = New System.Drawing.Point(428, 372)
        Me.bStart.Name = "bStart"
        Me.bStart.Size = New System.Drawing.Size(80, 26)
        Me.bStart.TabIndex = 1
        Me.bStart.Text = "&Start"
        Me.ToolTip1.SetToolTip(Me.bStart, "Start The Selected Action")
        '
        'bOptions
        '
        Me.bOptions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bOptions.Location = New System.Drawing.Point(16, 372)
        Me.bOptions.Name = "bOptions"
        Me.bOptions.Size = New System.Drawing.Size(80, 26)
        Me.bOptions.TabIndex = 2
        Me.bOptions.Text = "&Options"
        Me.ToolTip1.SetToolTip(Me.bOptions, "Configure Preferences")
        '
        'bAbout
        '
        Me.bAbout.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bAbout.Location = New System.Drawing.Point(108, 372)
        Me.bAbout.Name = "bAbout"
        Me.bAbout.Size = New System.Drawing.Size(80, 26)
        Me.bAbout.TabIndex = 5
        Me.bAbout.Text = "&About"
        Me.ToolTip1.SetToolTip(Me.bAbout, "About This Program")
        '
        'bHelp
        '
        Me.bHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bHelp.Location = New System.Drawing.Point(204, 372)
        Me.bHelp.Name = "bHelp"
        Me.bHelp.Size = New System.Drawing.Size(80, 26)
        Me.bHelp.TabIndex = 6
        Me.bHelp.Text = "&Help"
        Me.ToolTip1.SetToolTip(Me.bHelp, "Get Help")
        '
        'pStatus
        '
        Me.pStatus.Controls.Add(Me.GroupBox1)
        Me.pStatus.Controls.Add(Me.ListView1)
        Me.pStatus.Controls.Add(Me.pStatTop)
        Me.pStatus.Location = New System.Drawing.Point(520, 0)
        Me.pStatus.Name = "pStatus"
        Me.pStatus.Size = New System.Drawing.Size(614, 360)
        Me.pStatus.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lSpeed)
        Me.GroupBox1.Controls.Add(Me.lTemp)
        Me.GroupBox1.Controls.Add(Me.lProgressitem)
        Me.GroupBox1.Controls.Add(Me.lProgressTot)
        Me.GroupBox1.Controls.Add(Me.lElapsed)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.ProgressBar2)
        Me.GroupBox1.Controls.Add(Me.ProgressBar1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(16, 200)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(580, 144)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Current Progress"
        '
        'lSpeed
        '
        Me.lSpeed.AutoSize = True
        Me.lSpeed.Location = New System.Drawing.Point(468, 28)
        Me.lSpeed.Name = "lSpeed"
        Me.lSpeed.Size = New System.Drawing.Size(54, 17)
        Me.lSpeed.TabIndex = 8
        Me.lSpeed.Text = "Speed: 1x"
        Me.lSpeed.UseMnemonic = False
        Me.lSpeed.Visible = False
        '
        'lTemp
        '
        Me.lTemp.AutoSize = True
        Me.lTemp.Location = New System.Drawing.Point(532, 28)
        Me.lTemp.Name = "lTemp"
        Me.lTemp.Size = New System.Drawing.Size(33, 17)
        Me.lTemp.TabIndex = 7
        Me.lTemp.Text = "Temp"
        Me.lTemp.UseMnemonic = False
        Me.lTemp.Visible = False
        '
        'lProgressitem
        '
        Me.lProgressitem.AutoSize = True
        Me.lProgressitem.Location = New System.Drawing.Point(544, 56)
        Me.lProgressitem.Name = "lProgressitem"
        Me.lProgressitem.Size = New System.Drawing.Size(21, 17)
        Me.lProgressitem.TabIndex = 6
        Me.lProgressitem.Text = "0%"
        Me.lProgressitem.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lProgressTot
        '
        Me.lProgressTot.AutoSize = True
        Me.lProgressTot.Location = New System.Drawing.Point(531, 112)
        Me.lProgressTot.Name = "lProgressTot"
        Me.lProgressTot.Size = New System.Drawing.Size(34, 17)
        Me.lProgressTot.TabIndex = 5
        Me.lProgressTot.Text = "100%"
        Me.lProgressTot.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lElapsed
        '
        Me.lElapsed.AutoSize = True
        Me.lElapsed.Location = New System.Drawing.Point(441, 84)
        Me.lElapsed.Name = "lElapsed"
        Me.lElapsed.Size = New System.Drawing.Size(124, 17)
        Me.lElapsed.TabIndex = 4
        Me.lElapsed.Text = "Elapsed Time: 00:00:00"
        Me.lElapsed.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Total Progress:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Item Progress:"
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(12, 108)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(504, 23)
        Me.ProgressBar2.TabIndex = 1
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 52)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(504, 23)
        Me.ProgressBar1.TabIndex = 0
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader1, Me.ColumnHeader2})
        Me.ListView1.LargeImageList = Me.ImageList1
        Me.ListView1.Location = New System.Drawing.Point(16, 88)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(580, 97)
        Me.ListView1.SmallImageList = Me.ImageList1
        Me.ListView1.TabIndex = 1
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = ""
        Me.ColumnHeader3.Width = 24
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Time"
        Me.ColumnHeader1.Width = 125
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Event"
        Me.ColumnHeader2.Width = 415
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'pStatTop
        '
        Me.pStatTop.BackgroundImage = CType(resources.GetObject("pStatTop.BackgroundImage"), System.Drawing.Image)
        Me.pStatTop.Controls.Add(Me.lDescription)
        Me.pStatTop.Controls.Add(Me.lHeader)
        Me.pStatTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pStatTop.Location = New System.Drawing.Point(0, 0)
        Me.pStatTop.Name = "pStatTop"
        Me.pStatTop.Size = New System.Drawing.Size(614, 60)
        Me.pStatTop.TabIndex = 0
        '
        'lDescription
        '
        Me.lDescription.AutoSize = True
        Me.lDescription.BackColor = System.Drawing.Color.Transparent
        Me.lDescription.ForeColor = System.Drawing.Color.Black
        Me.lDescription.Location = New System.Drawing.Point(40, 32)
        Me.lDescription.Name = "lDescription"
        Me.lDescription.Size = New System.Drawing.Size(191, 17)
        Me.lDescription.TabIndex = 4
        Me.lDescription.Text = "Conversion in progress, please wait..."
        '
        'lHeader
        '
        Me.lHeader.AutoSize = True
        Me.lHeader.BackColor = System.Drawing.Color.Transparent
        Me.lHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lHeader.ForeColor = System.Drawing.Color.Black
        Me.lHeader.Location = New System.Drawing.Point(16, 8)
        Me.lHeader.Name = "lHeader"
        Me.lHeader.Size = New System.Drawing.Size(134, 17)
        Me.lHeader.TabIndex = 3
        Me.lHeader.Text = "Conversion in progress"
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'pPlay
        '
        Me.pPlay.Controls.Add(Me.Label6)
        Me.pPlay.Controls.Add(Me.PicAd3)
        Me.pPlay.Controls.Add(Me.pEQ)
        Me.pPlay.Controls.Add(Me.bStop)
        Me.pPlay.Controls.Add(Me.bPlay)
        Me.pPlay.Controls.Add(Me.Label3)
        Me.pPlay.Controls.Add(Me.tbVolume)
        Me.pPlay.Controls.Add(Me.Panel2)
        Me.pPlay.Location = New System.Drawing.Point(0, 0)
        Me.pPlay.Name = "pPlay"
        Me.pPlay.Size = New System.Drawing.Size(614, 360)
        Me.pPlay.TabIndex = 8
        Me.pPlay.Visible = False
        '
        'PicAd3
        '
        Me.PicAd3.BackColor = System.Drawing.Color.White
        Me.PicAd3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PicAd3.Image = CType(resources.GetObject("PicAd3.Image"), System.Drawing.Image)
        Me.PicAd3.Location = New System.Drawing.Point(320, 76)
        Me.PicAd3.Name = "PicAd3"
        Me.PicAd3.Size = New System.Drawing.Size(275, 62)
        Me.PicAd3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PicAd3.TabIndex = 109
        Me.PicAd3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PicAd3, "Get Karaoke-Go-Round Now! Click Here To Go To The Website")
        '
        'pEQ
        '
        Me.pEQ.Controls.Add(Me.lnkEqReset)
        Me.pEQ.Controls.Add(Me.lnkKeyReset)
        Me.pEQ.Controls.Add(Me.Label5)
        Me.pEQ.Controls.Add(Me.Label4)
        Me.pEQ.Controls.Add(Me.tbKey)
        Me.pEQ.Controls.Add(Me.tbEQ06)
        Me.pEQ.Controls.Add(Me.tbEQ07)
        Me.pEQ.Controls.Add(Me.tbEQ08)
        Me.pEQ.Controls.Add(Me.tbEQ09)
        Me.pEQ.Controls.Add(Me.tbEQ10)
        Me.pEQ.Controls.Add(Me.tbEQ05)
        Me.pEQ.Controls.Add(Me.tbEQ03)
        Me.pEQ.Controls.Add(Me.tbEQ04)
        Me.pEQ.Controls.Add(Me.tbEQ01)
        Me.pEQ.Controls.Add(Me.tbEQ02)
        Me.pEQ.Enabled = False
        Me.pEQ.Location = New System.Drawing.Point(8, 172)
        Me.pEQ.Name = "pEQ"
        Me.pEQ.Size = New System.Drawing.Size(284, 176)
        Me.pEQ.TabIndex = 108
        '
        'lnkEqReset
        '
        Me.lnkEqReset.AutoSize = True
        Me.lnkEqReset.Location = New System.Drawing.Point(248, 76)
        Me.lnkEqReset.Name = "lnkEqReset"
        Me.lnkEqReset.Size = New System.Drawing.Size(32, 17)
        Me.lnkEqReset.TabIndex = 122
        Me.lnkEqReset.TabStop = True
        Me.lnkEqReset.Text = "Reset"
        Me.lnkEqReset.Visible = False
        '
        'lnkKeyReset
        '
        Me.lnkKeyReset.AutoSize = True
        Me.lnkKeyReset.Location = New System.Drawing.Point(248, 4)
        Me.lnkKeyReset.Name = "lnkKeyReset"
        Me.lnkKeyReset.Size = New System.Drawing.Size(32, 17)
        Me.lnkKeyReset.TabIndex = 121
        Me.lnkKeyReset.TabStop = True
        Me.lnkKeyReset.Text = "Reset"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(4, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(63, 17)
        Me.Label5.TabIndex = 120
        Me.Label5.Text = "10 Band EQ"
        Me.Label5.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(4, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(68, 17)
        Me.Label4.TabIndex = 119
        Me.Label4.Text = "Key Changer"
        '
        'tbKey
        '
        Me.tbKey.LargeChange = 1
        Me.tbKey.Location = New System.Drawing.Point(4, 24)
        Me.tbKey.Maximum = 12
        Me.tbKey.Minimum = -12
        Me.tbKey.Name = "tbKey"
        Me.tbKey.Size = New System.Drawing.Size(276, 45)
        Me.tbKey.TabIndex = 118
        '
        'tbEQ06
        '
        Me.tbEQ06.AutoSize = False
        Me.tbEQ06.Location = New System.Drawing.Point(144, 96)
        Me.tbEQ06.Maximum = 15
        Me.tbEQ06.Minimum = -15
        Me.tbEQ06.Name = "tbEQ06"
        Me.tbEQ06.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ06.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ06.TabIndex = 117
        Me.tbEQ06.TickFrequency = 3
        Me.tbEQ06.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ06.Visible = False
        '
        'tbEQ07
        '
        Me.tbEQ07.AutoSize = False
        Me.tbEQ07.Location = New System.Drawing.Point(172, 96)
        Me.tbEQ07.Maximum = 15
        Me.tbEQ07.Minimum = -15
        Me.tbEQ07.Name = "tbEQ07"
        Me.tbEQ07.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ07.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ07.TabIndex = 116
        Me.tbEQ07.TickFrequency = 3
        Me.tbEQ07.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ07.Visible = False
        '
        'tbEQ08
        '
        Me.tbEQ08.AutoSize = False
        Me.tbEQ08.Location = New System.Drawing.Point(200, 96)
        Me.tbEQ08.Maximum = 15
        Me.tbEQ08.Minimum = -15
        Me.tbEQ08.Name = "tbEQ08"
        Me.tbEQ08.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ08.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ08.TabIndex = 115
        Me.tbEQ08.TickFrequency = 3
        Me.tbEQ08.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ08.Visible = False
        '
        'tbEQ09
        '
        Me.tbEQ09.AutoSize = False
        Me.tbEQ09.Location = New System.Drawing.Point(228, 96)
        Me.tbEQ09.Maximum = 15
        Me.tbEQ09.Minimum = -15
        Me.tbEQ09.Name = "tbEQ09"
        Me.tbEQ09.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ09.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ09.TabIndex = 114
        Me.tbEQ09.TickFrequency = 3
        Me.tbEQ09.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ09.Visible = False
        '
        'tbEQ10
        '
        Me.tbEQ10.AutoSize = False
        Me.tbEQ10.Location = New System.Drawing.Point(256, 96)
        Me.tbEQ10.Maximum = 15
        Me.tbEQ10.Minimum = -15
        Me.tbEQ10.Name = "tbEQ10"
        Me.tbEQ10.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ10.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ10.TabIndex = 113
        Me.tbEQ10.TickFrequency = 3
        Me.tbEQ10.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ10.Visible = False
        '
        'tbEQ05
        '
        Me.tbEQ05.AutoSize = False
        Me.tbEQ05.Location = New System.Drawing.Point(116, 96)
        Me.tbEQ05.Maximum = 15
        Me.tbEQ05.Minimum = -15
        Me.tbEQ05.Name = "tbEQ05"
        Me.tbEQ05.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ05.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ05.TabIndex = 112
        Me.tbEQ05.TickFrequency = 3
        Me.tbEQ05.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ05.Visible = False
        '
        'tbEQ03
        '
        Me.tbEQ03.AutoSize = False
        Me.tbEQ03.Location = New System.Drawing.Point(60, 96)
        Me.tbEQ03.Maximum = 15
        Me.tbEQ03.Minimum = -15
        Me.tbEQ03.Name = "tbEQ03"
        Me.tbEQ03.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ03.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ03.TabIndex = 111
        Me.tbEQ03.TickFrequency = 3
        Me.tbEQ03.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ03.Visible = False
        '
        'tbEQ04
        '
        Me.tbEQ04.AutoSize = False
        Me.tbEQ04.Location = New System.Drawing.Point(88, 96)
        Me.tbEQ04.Maximum = 15
        Me.tbEQ04.Minimum = -15
        Me.tbEQ04.Name = "tbEQ04"
        Me.tbEQ04.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ04.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ04.TabIndex = 110
        Me.tbEQ04.TickFrequency = 3
        Me.tbEQ04.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ04.Visible = False
        '
        'tbEQ01
        '
        Me.tbEQ01.AutoSize = False
        Me.tbEQ01.Location = New System.Drawing.Point(4, 96)
        Me.tbEQ01.Maximum = 15
        Me.tbEQ01.Minimum = -15
        Me.tbEQ01.Name = "tbEQ01"
        Me.tbEQ01.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ01.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ01.TabIndex = 109
        Me.tbEQ01.TickFrequency = 3
        Me.tbEQ01.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ01.Visible = False
        '
        'tbEQ02
        '
        Me.tbEQ02.AutoSize = False
        Me.tbEQ02.Location = New System.Drawing.Point(32, 96)
        Me.tbEQ02.Maximum = 15
        Me.tbEQ02.Minimum = -15
        Me.tbEQ02.Name = "tbEQ02"
        Me.tbEQ02.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.tbEQ02.Size = New System.Drawing.Size(22, 75)
        Me.tbEQ02.TabIndex = 108
        Me.tbEQ02.TickFrequency = 3
        Me.tbEQ02.TickStyle = System.Windows.Forms.TickStyle.None
        Me.tbEQ02.Visible = False
        '
        'bStop
        '
        Me.bStop.Enabled = False
        Me.bStop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bStop.Location = New System.Drawing.Point(156, 72)
        Me.bStop.Name = "bStop"
        Me.bStop.Size = New System.Drawing.Size(80, 26)
        Me.bStop.TabIndex = 105
        Me.bStop.Text = "&Stop"
        '
        'bPlay
        '
        Me.bPlay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bPlay.Location = New System.Drawing.Point(64, 72)
        Me.bPlay.Name = "bPlay"
        Me.bPlay.Size = New System.Drawing.Size(80, 26)
        Me.bPlay.TabIndex = 104
        Me.bPlay.Text = "&Play"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(12, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 17)
        Me.Label3.TabIndex = 101
        Me.Label3.Text = "Volume"
        '
        'tbVolume
        '
        Me.tbVolume.Location = New System.Drawing.Point(12, 116)
        Me.tbVolume.Maximum = 100
        Me.tbVolume.Name = "tbVolume"
        Me.tbVolume.Size = New System.Drawing.Size(276, 45)
        Me.tbVolume.TabIndex = 2
        Me.tbVolume.TickFrequency = 10
        Me.tbVolume.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.tbVolume.Value = 100
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.Controls.Add(Me.lTime)
        Me.Panel2.Controls.Add(Me.lPlayer)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(614, 60)
        Me.Panel2.TabIndex = 0
        '
        'lTime
        '
        Me.lTime.AutoSize = True
        Me.lTime.BackColor = System.Drawing.Color.Transparent
        Me.lTime.ForeColor = System.Drawing.Color.Black
        Me.lTime.Location = New System.Drawing.Point(40, 32)
        Me.lTime.Name = "lTime"
        Me.lTime.Size = New System.Drawing.Size(113, 17)
        Me.lTime.TabIndex = 4
        Me.lTime.Text = "+00:00 -00:00  00:00"
        '
        'lPlayer
        '
        Me.lPlayer.AutoSize = True
        Me.lPlayer.BackColor = System.Drawing.Color.Transparent
        Me.lPlayer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lPlayer.ForeColor = System.Drawing.Color.Black
        Me.lPlayer.Location = New System.Drawing.Point(16, 8)
        Me.lPlayer.Name = "lPlayer"
        Me.lPlayer.Size = New System.Drawing.Size(81, 17)
        Me.lPlayer.TabIndex = 3
        Me.lPlayer.Text = "CD+G Player:"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(320, 148)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(276, 184)
        Me.Label6.TabIndex = 110
        Me.Label6.Text = "This is the same playback engine used by Karaoke-Go-Round, the ultimate karaoke r" & _
        "otation management and playback software. Download the demo today!"
        '
        'MP3GToolz
        '
        Me.AcceptButton = Me.bStart
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.bCancel
        Me.ClientSize = New System.Drawing.Size(614, 408)
        Me.Controls.Add(Me.pPlay)
        Me.Controls.Add(Me.pStatus)
        Me.Controls.Add(Me.bHelp)
        Me.Controls.Add(Me.bAbout)
        Me.Controls.Add(Me.bOptions)
        Me.Controls.Add(Me.bCancel)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.bStart)
        Me.Controls.Add(Me.pBackground)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "MP3GToolz"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MP3+G Toolz"
        Me.pBackground.ResumeLayout(False)
        Me.pMain.ResumeLayout(False)
        Me.pStatus.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.pStatTop.ResumeLayout(False)
        Me.pPlay.ResumeLayout(False)
        Me.pEQ.ResumeLayout(False)
        CType(Me.tbKey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ06, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ07, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ08, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ09, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ05, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ03, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ04, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ01, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbEQ02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbVolume, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
