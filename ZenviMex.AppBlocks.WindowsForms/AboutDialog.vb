''' <summary>
''' A small About box with the product name, version and copyright read from the program file.
''' </summary>
Public Class AboutDialog

    ''' <summary>
    ''' The program's assembly; its file is read when AboutBox gets no path.
    ''' </summary>
    Public Property Assm As Reflection.Assembly

    Public Sub AboutBox(ByVal owner As Form, ByVal exePath As String, ByVal productName As String, ByVal modal As Boolean)
        Dim info As New ZenviMex.AppBlocks.Security.VersionResource
        If exePath = "" AndAlso Assm IsNot Nothing Then exePath = Assm.Location
        info.ProductName = productName
        info.AssemblyName = exePath
        info.Refresh()

        Dim dlg As New Form
        dlg.Text = "About " & productName
        dlg.FormBorderStyle = FormBorderStyle.FixedDialog
        dlg.StartPosition = FormStartPosition.CenterParent
        dlg.MinimizeBox = False
        dlg.MaximizeBox = False
        dlg.ShowInTaskbar = False
        dlg.ClientSize = New Drawing.Size(320, 130)

        Dim y As Integer = 12
        For Each s As String In New String() {info.ProductName, "Version " & info.ProductVersion, info.Copyright}
            Dim lbl As New Label
            lbl.Text = s
            lbl.SetBounds(12, y, 296, 20)
            dlg.Controls.Add(lbl)
            y += 24
        Next

        Dim ok As New Button
        ok.Text = "OK"
        ok.DialogResult = DialogResult.OK
        ok.SetBounds(233, 95, 75, 24)
        dlg.Controls.Add(ok)
        dlg.AcceptButton = ok
        dlg.CancelButton = ok

        If modal Then
            dlg.ShowDialog(owner)
            dlg.Dispose()
        Else
            dlg.Show(owner)
        End If
    End Sub

End Class
