Partial Class MediaInfoEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents DocumentContainer1 As TD.SandDock.DocumentContainer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MediaInfoEditor))
        Me.DocumentContainer1 = New TD.SandDock.DocumentContainer()
        Me.Tab1 = New TD.SandDock.DockControl()
        Me.tTrackNo = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tTrackYear = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.bBrowse = New System.Windows.Forms.Button()
        Me.tComment = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tGenre = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tAlbum = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tArtist = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tTitle = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tFilename = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Tab2 = New TD.SandDock.DockControl()
        Me.pRating = New System.Windows.Forms.PictureBox()
        Me.lTime = New System.Windows.Forms.Label()
        Me.tMood = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.tRating = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.bDetectBPM = New System.Windows.Forms.Button()
        Me.tBPM = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.bPostOut = New System.Windows.Forms.Button()
        Me.tPostOut = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.bPostIn = New System.Windows.Forms.Button()
        Me.tPostIn = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.bCueOut = New System.Windows.Forms.Button()
        Me.tCueOut = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.bCueIn = New System.Windows.Forms.Button()
        Me.tCueIn = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.bStop = New System.Windows.Forms.Button()
        Me.bPlay = New System.Windows.Forms.Button()
        Me.Preview = New System.Windows.Forms.Panel()
        Me.Tab3 = New TD.SandDock.DockControl()
        Me.lHistory = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Rating5 = New System.Windows.Forms.PictureBox()
        Me.Rating4 = New System.Windows.Forms.PictureBox()
        Me.Rating3 = New System.Windows.Forms.PictureBox()
        Me.Rating2 = New System.Windows.Forms.PictureBox()
        Me.Rating1 = New System.Windows.Forms.PictureBox()
        Me.Rating0 = New System.Windows.Forms.PictureBox()
        Me.bCancel = New System.Windows.Forms.Button()
        Me.bOK = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.DocumentContainer1.SuspendLayout()
        Me.Tab1.SuspendLayout()
        Me.Tab2.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tab3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DocumentContainer1
        '
        Me.DocumentContainer1.Controls.Add(Me.Tab1)
        Me.DocumentContainer1.Controls.Add(Me.Tab2)
        Me.DocumentContainer1.Controls.Add(Me.Tab3)
        Me.DocumentContainer1.Cursor = System.Windows.Forms.Cursors.Default
        Me.DocumentContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentContainer1.Guid = New System.Guid("bd3f0924-9fa0-4cdc-9bd2-a28486fe3980")
        Me.DocumentContainer1.LayoutSystem = New TD.SandDock.SplitLayoutSystem(250, 400, System.Windows.Forms.Orientation.Horizontal, New TD.SandDock.LayoutSystemBase() {New TD.SandDock.DocumentLayoutSystem(590, 302, New TD.SandDock.DockControl() {Me.Tab1, Me.Tab2, Me.Tab3}, Me.Tab1)})
        Me.DocumentContainer1.Location = New System.Drawing.Point(0, 0)
        Me.DocumentContainer1.Manager = Nothing
        Me.DocumentContainer1.Name = "DocumentContainer1"
        Me.DocumentContainer1.Renderer = New TD.SandDock.Rendering.Office2003Renderer()
        Me.DocumentContainer1.Size = New System.Drawing.Size(592, 308)
        Me.DocumentContainer1.TabIndex = 0
        '
        'Tab1
        '
        Me.Tab1.AutoScroll = True
        Me.Tab1.Closable = False
        Me.Tab1.Collapsible = False
        Me.Tab1.Controls.Add(Me.tTrackNo)
        Me.Tab1.Controls.Add(Me.Label8)
        Me.Tab1.Controls.Add(Me.tTrackYear)
        Me.Tab1.Controls.Add(Me.Label7)
        Me.Tab1.Controls.Add(Me.bBrowse)
        Me.Tab1.Controls.Add(Me.tComment)
        Me.Tab1.Controls.Add(Me.Label6)
        Me.Tab1.Controls.Add(Me.tGenre)
        Me.Tab1.Controls.Add(Me.Label5)
        Me.Tab1.Controls.Add(Me.tAlbum)
        Me.Tab1.Controls.Add(Me.Label4)
        Me.Tab1.Controls.Add(Me.tArtist)
        Me.Tab1.Controls.Add(Me.Label3)
        Me.Tab1.Controls.Add(Me.tTitle)
        Me.Tab1.Controls.Add(Me.Label2)
        Me.Tab1.Controls.Add(Me.tFilename)
        Me.Tab1.Controls.Add(Me.Label1)
        Me.Tab1.Guid = New System.Guid("5c7d8fae-d5c6-4e48-bcb7-7d668ab4e94b")
        Me.Tab1.Location = New System.Drawing.Point(5, 33)
        Me.Tab1.Name = "Tab1"
        Me.Tab1.Size = New System.Drawing.Size(582, 266)
        Me.Tab1.TabIndex = 0
        Me.Tab1.Text = "Track Info"
        '
        'tTrackNo
        '
        Me.tTrackNo.Location = New System.Drawing.Point(376, 120)
        Me.tTrackNo.Name = "tTrackNo"
        Me.tTrackNo.Size = New System.Drawing.Size(48, 21)
        Me.tTrackNo.TabIndex = 17
        Me.tTrackNo.Text = ""
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Location = New System.Drawing.Point(320, 122)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(36, 17)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Trac&k:"
        '
        'tTrackYear
        '
        Me.tTrackYear.Location = New System.Drawing.Point(503, 120)
        Me.tTrackYear.Name = "tTrackYear"
        Me.tTrackYear.Size = New System.Drawing.Size(68, 21)
        Me.tTrackYear.TabIndex = 15
        Me.tTrackYear.Text = ""
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Location = New System.Drawing.Point(448, 122)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(31, 17)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "&Year:"
        '
        'bBrowse
        '
        Me.bBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bBrowse.Location = New System.Drawing.Point(527, 8)
        Me.bBrowse.Name = "bBrowse"
        Me.bBrowse.Size = New System.Drawing.Size(44, 21)
        Me.bBrowse.TabIndex = 13
        Me.bBrowse.Text = "&..."
        '
        'tComment
        '
        Me.tComment.Location = New System.Drawing.Point(111, 148)
        Me.tComment.Multiline = True
        Me.tComment.Name = "tComment"
        Me.tComment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tComment.Size = New System.Drawing.Size(460, 104)
        Me.tComment.TabIndex = 12
        Me.tComment.Text = ""
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Location = New System.Drawing.Point(11, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 17)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Co&mment:"
        '
        'tGenre
        '
        Me.tGenre.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tGenre.Location = New System.Drawing.Point(112, 120)
        Me.tGenre.Name = "tGenre"
        Me.tGenre.Size = New System.Drawing.Size(180, 21)
        Me.tGenre.Sorted = True
        Me.tGenre.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Location = New System.Drawing.Point(12, 122)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 17)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "&Genre:"
        '
        'tAlbum
        '
        Me.tAlbum.Location = New System.Drawing.Point(111, 92)
        Me.tAlbum.Name = "tAlbum"
        Me.tAlbum.Size = New System.Drawing.Size(460, 21)
        Me.tAlbum.TabIndex = 7
        Me.tAlbum.Text = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Location = New System.Drawing.Point(11, 94)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 17)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "A&lbum:"
        '
        'tArtist
        '
        Me.tArtist.Location = New System.Drawing.Point(111, 64)
        Me.tArtist.Name = "tArtist"
        Me.tArtist.Size = New System.Drawing.Size(460, 21)
        Me.tArtist.TabIndex = 5
        Me.tArtist.Text = ""
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(12, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 17)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "&Artist:"
        '
        'tTitle
        '
        Me.tTitle.Location = New System.Drawing.Point(111, 36)
        Me.tTitle.Name = "tTitle"
        Me.tTitle.Size = New System.Drawing.Size(460, 21)
        Me.tTitle.TabIndex = 3
        Me.tTitle.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Location = New System.Drawing.Point(12, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(30, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "&Title:"
        '
        'tFilename
        '
        Me.tFilename.Location = New System.Drawing.Point(112, 8)
        Me.tFilename.Name = "tFilename"
        Me.tFilename.ReadOnly = True
        Me.tFilename.Size = New System.Drawing.Size(412, 21)
        Me.tFilename.TabIndex = 1
        Me.tFilename.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(12, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Locat&ion:"
        '
        'Tab2
        '
        Me.Tab2.Closable = False
        Me.Tab2.Collapsible = False
        Me.Tab2.Controls.Add(Me.pRating)
        Me.Tab2.Controls.Add(Me.lTime)
        Me.Tab2.Controls.Add(Me.tMood)
        Me.Tab2.Controls.Add(Me.Label15)
        Me.Tab2.Controls.Add(Me.tRating)
        Me.Tab2.Controls.Add(Me.Label14)
        Me.Tab2.Controls.Add(Me.bDetectBPM)
        Me.Tab2.Controls.Add(Me.tBPM)
        Me.Tab2.Controls.Add(Me.Label13)
        Me.Tab2.Controls.Add(Me.bPostOut)
        Me.Tab2.Controls.Add(Me.tPostOut)
        Me.Tab2.Controls.Add(Me.Label12)
        Me.Tab2.Controls.Add(Me.bPostIn)
        Me.Tab2.Controls.Add(Me.tPostIn)
        Me.Tab2.Controls.Add(Me.Label11)
        Me.Tab2.Controls.Add(Me.bCueOut)
        Me.Tab2.Controls.Add(Me.tCueOut)
        Me.Tab2.Controls.Add(Me.Label10)
        Me.Tab2.Controls.Add(Me.bCueIn)
        Me.Tab2.Controls.Add(Me.tCueIn)
        Me.Tab2.Controls.Add(Me.Label9)
        Me.Tab2.Controls.Add(Me.TrackBar1)
        Me.Tab2.Controls.Add(Me.bStop)
        Me.Tab2.Controls.Add(Me.bPlay)
        Me.Tab2.Controls.Add(Me.Preview)
        Me.Tab2.Guid = New System.Guid("772c458f-5e07-42fe-ba64-1c89b00072d1")
        Me.Tab2.Location = New System.Drawing.Point(5, 33)
        Me.Tab2.Name = "Tab2"
        Me.Tab2.Size = New System.Drawing.Size(582, 266)
        Me.Tab2.TabIndex = 1
        Me.Tab2.Text = "Advanced"
        '
        'pRating
        '
        Me.pRating.Image = CType(resources.GetObject("pRating.Image"), System.Drawing.Bitmap)
        Me.pRating.Location = New System.Drawing.Point(112, 152)
        Me.pRating.Name = "pRating"
        Me.pRating.Size = New System.Drawing.Size(65, 12)
        Me.pRating.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pRating.TabIndex = 32
        Me.pRating.TabStop = False
        '
        'lTime
        '
        Me.lTime.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lTime.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lTime.Location = New System.Drawing.Point(308, 216)
        Me.lTime.Name = "lTime"
        Me.lTime.Size = New System.Drawing.Size(148, 40)
        Me.lTime.TabIndex = 31
        Me.lTime.Text = "Stopped"
        '
        'tMood
        '
        Me.tMood.Items.AddRange(New Object() {"Angry", "Groovy", "Happy", "Party", "Quirky", "Rockin", "Sad", "Soothing", "Spooky", "Sunday Brunch", "Trippy", "Work"})
        Me.tMood.Location = New System.Drawing.Point(112, 176)
        Me.tMood.Name = "tMood"
        Me.tMood.Size = New System.Drawing.Size(184, 21)
        Me.tMood.Sorted = True
        Me.tMood.TabIndex = 30
        Me.tMood.Text = "Unknown"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label15.Location = New System.Drawing.Point(12, 180)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(35, 17)
        Me.Label15.TabIndex = 29
        Me.Label15.Text = "Mood:"
        '
        'tRating
        '
        Me.tRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.tRating.Items.AddRange(New Object() {"0 (No Rating)", "1 Star", "2 Stars", "3 Stars", "4 Stars", "5 Stars"})
        Me.tRating.Location = New System.Drawing.Point(188, 148)
        Me.tRating.Name = "tRating"
        Me.tRating.Size = New System.Drawing.Size(112, 21)
        Me.tRating.Sorted = True
        Me.tRating.TabIndex = 28
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(12, 150)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(40, 17)
        Me.Label14.TabIndex = 27
        Me.Label14.Text = "Rating:"
        '
        'bDetectBPM
        '
        Me.bDetectBPM.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bDetectBPM.Location = New System.Drawing.Point(212, 120)
        Me.bDetectBPM.Name = "bDetectBPM"
        Me.bDetectBPM.Size = New System.Drawing.Size(88, 21)
        Me.bDetectBPM.TabIndex = 26
        Me.bDetectBPM.Text = "Detect"
        '
        'tBPM
        '
        Me.tBPM.Location = New System.Drawing.Point(112, 120)
        Me.tBPM.Name = "tBPM"
        Me.tBPM.Size = New System.Drawing.Size(92, 21)
        Me.tBPM.TabIndex = 25
        Me.tBPM.Text = "0"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(12, 124)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(30, 17)
        Me.Label13.TabIndex = 24
        Me.Label13.Text = "BPM:"
        '
        'bPostOut
        '
        Me.bPostOut.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bPostOut.Location = New System.Drawing.Point(248, 92)
        Me.bPostOut.Name = "bPostOut"
        Me.bPostOut.Size = New System.Drawing.Size(52, 21)
        Me.bPostOut.TabIndex = 23
        Me.bPostOut.Text = "Set"
        '
        'tPostOut
        '
        Me.tPostOut.Location = New System.Drawing.Point(112, 92)
        Me.tPostOut.Name = "tPostOut"
        Me.tPostOut.Size = New System.Drawing.Size(128, 21)
        Me.tPostOut.TabIndex = 22
        Me.tPostOut.Text = "0"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(12, 96)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(51, 17)
        Me.Label12.TabIndex = 21
        Me.Label12.Text = "Post Out:"
        '
        'bPostIn
        '
        Me.bPostIn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bPostIn.Location = New System.Drawing.Point(248, 64)
        Me.bPostIn.Name = "bPostIn"
        Me.bPostIn.Size = New System.Drawing.Size(52, 21)
        Me.bPostIn.TabIndex = 20
        Me.bPostIn.Text = "Set"
        '
        'tPostIn
        '
        Me.tPostIn.Location = New System.Drawing.Point(112, 64)
        Me.tPostIn.Name = "tPostIn"
        Me.tPostIn.Size = New System.Drawing.Size(128, 21)
        Me.tPostIn.TabIndex = 19
        Me.tPostIn.Text = "0"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label11.Location = New System.Drawing.Point(12, 68)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(43, 17)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Post In:"
        '
        'bCueOut
        '
        Me.bCueOut.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bCueOut.Location = New System.Drawing.Point(248, 36)
        Me.bCueOut.Name = "bCueOut"
        Me.bCueOut.Size = New System.Drawing.Size(52, 21)
        Me.bCueOut.TabIndex = 17
        Me.bCueOut.Text = "Set"
        '
        'tCueOut
        '
        Me.tCueOut.Location = New System.Drawing.Point(112, 36)
        Me.tCueOut.Name = "tCueOut"
        Me.tCueOut.Size = New System.Drawing.Size(128, 21)
        Me.tCueOut.TabIndex = 16
        Me.tCueOut.Text = "0"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Location = New System.Drawing.Point(12, 38)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(49, 17)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "Cue Out:"
        '
        'bCueIn
        '
        Me.bCueIn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bCueIn.Location = New System.Drawing.Point(248, 8)
        Me.bCueIn.Name = "bCueIn"
        Me.bCueIn.Size = New System.Drawing.Size(52, 21)
        Me.bCueIn.TabIndex = 14
        Me.bCueIn.Text = "Set"
        '
        'tCueIn
        '
        Me.tCueIn.Location = New System.Drawing.Point(112, 8)
        Me.tCueIn.Name = "tCueIn"
        Me.tCueIn.Size = New System.Drawing.Size(128, 21)
        Me.tCueIn.TabIndex = 9
        Me.tCueIn.Text = "0"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Location = New System.Drawing.Point(12, 10)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(41, 17)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Cue In:"
        '
        'TrackBar1
        '
        Me.TrackBar1.Enabled = False
        Me.TrackBar1.Location = New System.Drawing.Point(12, 212)
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(288, 45)
        Me.TrackBar1.TabIndex = 3
        '
        'bStop
        '
        Me.bStop.Enabled = False
        Me.bStop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bStop.Location = New System.Drawing.Point(476, 240)
        Me.bStop.Name = "bStop"
        Me.bStop.Size = New System.Drawing.Size(100, 24)
        Me.bStop.TabIndex = 2
        Me.bStop.Text = "&Stop"
        '
        'bPlay
        '
        Me.bPlay.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bPlay.Location = New System.Drawing.Point(476, 212)
        Me.bPlay.Name = "bPlay"
        Me.bPlay.Size = New System.Drawing.Size(100, 24)
        Me.bPlay.TabIndex = 1
        Me.bPlay.Text = "&Play"
        '
        'Preview
        '
        Me.Preview.BackColor = System.Drawing.Color.Black
        Me.Preview.BackgroundImage = CType(resources.GetObject("Preview.BackgroundImage"), System.Drawing.Image)
        Me.Preview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Preview.Location = New System.Drawing.Point(308, 8)
        Me.Preview.Name = "Preview"
        Me.Preview.Size = New System.Drawing.Size(268, 200)
        Me.Preview.TabIndex = 0
        '
        'Tab3
        '
        Me.Tab3.Closable = False
        Me.Tab3.Collapsible = False
        Me.Tab3.Controls.Add(Me.lHistory)
        Me.Tab3.Guid = New System.Guid("3ee9c73e-a694-4223-ae38-bda568f2e5e2")
        Me.Tab3.Location = New System.Drawing.Point(5, 33)
        Me.Tab3.Name = "Tab3"
        Me.Tab3.Size = New System.Drawing.Size(582, 266)
        Me.Tab3.TabIndex = 2
        Me.Tab3.Text = "Track History"
        '
        'lHistory
        '
        Me.lHistory.AutoSize = True
        Me.lHistory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lHistory.Location = New System.Drawing.Point(12, 8)
        Me.lHistory.Name = "lHistory"
        Me.lHistory.Size = New System.Drawing.Size(96, 17)
        Me.lHistory.TabIndex = 1
        Me.lHistory.Text = "Not Finished Yet..."
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Rating5)
        Me.Panel1.Controls.Add(Me.Rating4)
        Me.Panel1.Controls.Add(Me.Rating3)
        Me.Panel1.Controls.Add(Me.Rating2)
        Me.Panel1.Controls.Add(Me.Rating1)
        Me.Panel1.Controls.Add(Me.Rating0)
        Me.Panel1.Controls.Add(Me.bCancel)
        Me.Panel1.Controls.Add(Me.bOK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 312)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(592, 44)
        Me.Panel1.TabIndex = 1
        '
        'Rating5
        '
        Me.Rating5.Image = CType(resources.GetObject("Rating5.Image"), System.Drawing.Bitmap)
        Me.Rating5.Location = New System.Drawing.Point(160, 24)
        Me.Rating5.Name = "Rating5"
        Me.Rating5.Size = New System.Drawing.Size(65, 12)
        Me.Rating5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Rating5.TabIndex = 38
        Me.Rating5.TabStop = False
        Me.Rating5.Visible = False
        '
        'Rating4
        '
        Me.Rating4.Image = CType(resources.GetObject("Rating4.Image"), System.Drawing.Bitmap)
        Me.Rating4.Location = New System.Drawing.Point(160, 8)
        Me.Rating4.Name = "Rating4"
        Me.Rating4.Size = New System.Drawing.Size(65, 12)
        Me.Rating4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Rating4.TabIndex = 37
        Me.Rating4.TabStop = False
        Me.Rating4.Visible = False
        '
        'Rating3
        '
        Me.Rating3.Image = CType(resources.GetObject("Rating3.Image"), System.Drawing.Bitmap)
        Me.Rating3.Location = New System.Drawing.Point(84, 24)
        Me.Rating3.Name = "Rating3"
        Me.Rating3.Size = New System.Drawing.Size(65, 12)
        Me.Rating3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Rating3.TabIndex = 36
        Me.Rating3.TabStop = False
        Me.Rating3.Visible = False
        '
        'Rating2
        '
        Me.Rating2.Image = CType(resources.GetObject("Rating2.Image"), System.Drawing.Bitmap)
        Me.Rating2.Location = New System.Drawing.Point(84, 8)
        Me.Rating2.Name = "Rating2"
        Me.Rating2.Size = New System.Drawing.Size(65, 12)
        Me.Rating2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Rating2.TabIndex = 35
        Me.Rating2.TabStop = False
        Me.Rating2.Visible = False
        '
        'Rating1
        '
        Me.Rating1.Image = CType(resources.GetObject("Rating1.Image"), System.Drawing.Bitmap)
        Me.Rating1.Location = New System.Drawing.Point(12, 24)
        Me.Rating1.Name = "Rating1"
        Me.Rating1.Size = New System.Drawing.Size(65, 12)
        Me.Rating1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Rating1.TabIndex = 34
        Me.Rating1.TabStop = False
        Me.Rating1.Visible = False
        '
        'Rating0
        '
        Me.Rating0.Image = CType(resources.GetObject("Rating0.Image"), System.Drawing.Bitmap)
        Me.Rating0.Location = New System.Drawing.Point(12, 8)
        Me.Rating0.Name = "Rating0"
        Me.Rating0.Size = New System.Drawing.Size(65, 12)
        Me.Rating0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Rating0.TabIndex = 33
        Me.Rating0.TabStop = False
        Me.Rating0.Visible = False
        '
        'bCancel
        '
        Me.bCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.bCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bCancel.Location = New System.Drawing.Point(500, 8)
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Size = New System.Drawing.Size(84, 28)
        Me.bCancel.TabIndex = 1
        Me.bCancel.Text = "&Cancel"
        '
        'bOK
        '
        Me.bOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.bOK.Location = New System.Drawing.Point(404, 8)
        Me.bOK.Name = "bOK"
        Me.bOK.Size = New System.Drawing.Size(84, 28)
        Me.bOK.TabIndex = 0
        Me.bOK.Text = "&OK"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'MediaInfoEditor
        '
        Me.AcceptButton = Me.bOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.bCancel
        Me.ClientSize = New System.Drawing.Size(592, 356)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DocumentContainer1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MediaInfoEditor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Media Info Editor"
        Me.DocumentContainer1.ResumeLayout(False)
        Me.Tab1.ResumeLayout(False)
        Me.Tab2.ResumeLayout(False)
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tab3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents bDetectBPM As System.Windows.Forms.Button
    Friend WithEvents tMood As System.Windows.Forms.ComboBox
    Friend WithEvents tRating As System.Windows.Forms.ComboBox
    Friend WithEvents tBPM As System.Windows.Forms.TextBox
    Friend WithEvents bPostOut As System.Windows.Forms.Button
    Friend WithEvents tPostOut As System.Windows.Forms.TextBox
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents bPostIn As System.Windows.Forms.Button
    Friend WithEvents tPostIn As System.Windows.Forms.TextBox
    Friend WithEvents bCueOut As System.Windows.Forms.Button
    Friend WithEvents tCueOut As System.Windows.Forms.TextBox
    Friend WithEvents bCueIn As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tCueIn As System.Windows.Forms.TextBox
    Friend WithEvents Tab1 As TD.SandDock.DockControl
    Friend WithEvents Tab2 As TD.SandDock.DockControl
    Friend WithEvents Tab3 As TD.SandDock.DockControl
    Friend WithEvents tTrackNo As System.Windows.Forms.TextBox
    Friend WithEvents tTrackYear As System.Windows.Forms.TextBox
    Friend WithEvents tFilename As System.Windows.Forms.TextBox
    Friend WithEvents tComment As System.Windows.Forms.TextBox
    Friend WithEvents Preview As System.Windows.Forms.Panel
    Friend WithEvents lHistory As System.Windows.Forms.Label
    Friend WithEvents pRating As System.Windows.Forms.PictureBox
    Friend WithEvents Rating0 As System.Windows.Forms.PictureBox
    Friend WithEvents Rating1 As System.Windows.Forms.PictureBox
    Friend WithEvents Rating2 As System.Windows.Forms.PictureBox
    Friend WithEvents Rating3 As System.Windows.Forms.PictureBox
    Friend WithEvents Rating4 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Rating5 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents bPlay As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents bStop As System.Windows.Forms.Button
    Friend WithEvents bBrowse As System.Windows.Forms.Button
    Friend WithEvents bCancel As System.Windows.Forms.Button
    Friend WithEvents lTime As System.Windows.Forms.Label
    Friend WithEvents bOK As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tGenre As System.Windows.Forms.ComboBox
    Friend WithEvents tArtist As System.Windows.Forms.TextBox
    Friend WithEvents tAlbum As System.Windows.Forms.TextBox
End Class
