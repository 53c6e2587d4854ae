' Shows one topic from the compiled help file next to the executable in a browser control, keeping
' the browser inset inside its panel as the form resizes.
Imports MP3GToolz4.Utilities

Public Class fQuickHelp
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub Panel2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel2.Resize
        Dim intPadd As Integer

        ' Leaves a 10-pixel margin on every side, so a 400 by 300 panel gives a browser at (10,
        ' 10) sized 380 by 280.
        intPadd = 10
        wb1.Left = intPadd
        wb1.Top = intPadd
        wb1.Width = Panel2.Width - (intPadd * 2)
        wb1.Height = Panel2.Height - (intPadd * 2)

    End Sub

    Private Sub fQuickHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Application.ProductName & " Help"
        ' Called directly so the browser is laid out on first display, not only after a later
        ' resize.
        Panel2_Resize(sender, e)

        Dim F As New ZenviMex.AppBlocks.WindowsForms.File
        ' The mk:@MSITStore: URL opens a page inside the .chm file, with spaces in the topic name
        ' escaped as %20.
        wb1.Navigate("mk:@MSITStore:" & F.FixPath(F.GetPath(Application.ExecutablePath)) & "MP3GToolz.chm::/Converting%20Zip%20or%20Audio+G%20files.html")

    End Sub

    Private Sub fQuickHelp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub

    Private Sub fQuickHelp_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Panel2_Resize(sender, e)
    End Sub
End Class
