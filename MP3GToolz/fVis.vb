Imports MP3GToolz4.Utilities
Imports System.ComponentModel
Partial Public Class fVis

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

  Private Sub picVis_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picVis.DoubleClick
    ' Maximized or minimized both return to Normal.
    If Me.WindowState = FormWindowState.Normal Then
      Me.WindowState = FormWindowState.Maximized
    Else
      Me.WindowState = FormWindowState.Normal
    End If
  End Sub
  Private Sub fVis_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Uses the same Me.Name key as the save in fVis_Closing, so both refer to one entry.
    SaveScreen.LoadWindowSize(Me, Me.Name)
  End Sub
  Private Sub fVis_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
    SaveScreen.SaveWindowSize(Me, Me.Name)
  End Sub

End Class
