Partial Public Class fVis
  Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub


	Friend WithEvents picVis As System.Windows.Forms.PictureBox
    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(fVis))
    Me.picVis = New System.Windows.Forms.PictureBox
    Me.SuspendLayout()
    '
    'picVis
    '
    Me.picVis.BackColor = System.Drawing.Color.Black
    Me.picVis.Dock = System.Windows.Forms.DockStyle.Fill
    Me.picVis.Location = New System.Drawing.Point(0, 0)
    Me.picVis.Name = "picVis"
    Me.picVis.Size = New System.Drawing.Size(320, 238)
    Me.picVis.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
    Me.picVis.TabIndex = 0
    Me.picVis.TabStop = False
    '
    'fVis
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
    Me.ClientSize = New System.Drawing.Size(320, 238)
    Me.Controls.Add(Me.picVis)
    Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "fVis"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "CD+G Output Window"
    Me.ResumeLayout(False)

  End Sub

End Class
