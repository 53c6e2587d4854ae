Partial Class fQuickHelp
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents pPrint As System.Windows.Forms.PictureBox
    Friend WithEvents pFullHelp As System.Windows.Forms.PictureBox
    Friend WithEvents wb1 As AxSHDocVw.AxWebBrowser

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(fQuickHelp))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pFullHelp = New System.Windows.Forms.PictureBox()
        Me.pPrint = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.wb1 = New AxSHDocVw.AxWebBrowser()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.wb1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.pFullHelp)
        Me.Panel1.Controls.Add(Me.pPrint)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(292, 32)
        Me.Panel1.TabIndex = 1
        '
        'pFullHelp
        '
        Me.pFullHelp.BackColor = System.Drawing.Color.Transparent
        Me.pFullHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pFullHelp.Image = CType(resources.GetObject("pFullHelp.Image"), System.Drawing.Image)
        Me.pFullHelp.Location = New System.Drawing.Point(60, 4)
        Me.pFullHelp.Name = "pFullHelp"
        Me.pFullHelp.Size = New System.Drawing.Size(61, 23)
        Me.pFullHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pFullHelp.TabIndex = 1
        Me.pFullHelp.TabStop = False
        '
        'pPrint
        '
        Me.pPrint.BackColor = System.Drawing.Color.Transparent
        Me.pPrint.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pPrint.Image = CType(resources.GetObject("pPrint.Image"), System.Drawing.Image)
        Me.pPrint.Location = New System.Drawing.Point(8, 4)
        Me.pPrint.Name = "pPrint"
        Me.pPrint.Size = New System.Drawing.Size(45, 23)
        Me.pPrint.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pPrint.TabIndex = 0
        Me.pPrint.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(132, Byte), Integer), CType(CType(162, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.Controls.Add(Me.wb1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 32)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(292, 374)
        Me.Panel2.TabIndex = 3
        '
        'wb1
        '
        Me.wb1.ContainingControl = Me
        Me.wb1.Enabled = True
        Me.wb1.Location = New System.Drawing.Point(12, 8)
        Me.wb1.OcxState = CType(resources.GetObject("wb1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.wb1.Size = New System.Drawing.Size(264, 348)
        Me.wb1.TabIndex = 0
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 32)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(292, 2)
        Me.Panel3.TabIndex = 4
        '
        'fQuickHelp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(292, 406)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "fQuickHelp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ProductName Help"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.wb1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
