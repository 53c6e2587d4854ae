' Saves and restores a form's bounds, window state and TopMost flag with the VB registry setting
' functions. Values sit under the form's product name, in a section named from the caller's
' formName plus "Location". SaveWindowSize and LoadWindowSize must be given the same formName to
' share values.
Option Explicit On
Imports System.Windows.Forms

Module SaveScreen

    Public Sub SaveWindowSize(ByVal frm1 As Form, ByVal formName As String)
        ' Bounds are written only in the normal state, so a maximized or minimized form keeps its
        ' last normal size and position.
        If frm1.WindowState = FormWindowState.Normal Then
            SaveSetting(frm1.ProductName, formName & "Location", "Left", frm1.Left.ToString)
            SaveSetting(frm1.ProductName, formName & "Location", "Top", frm1.Top.ToString)
            SaveSetting(frm1.ProductName, formName & "Location", "Height", frm1.Height.ToString)
            SaveSetting(frm1.ProductName, formName & "Location", "Width", frm1.Width.ToString)
        End If
        SaveSetting(frm1.ProductName, formName & "Location", "TopMost", (frm1.TopMost.ToString))
        SaveSetting(frm1.ProductName, formName & "Location", "State", (CType(frm1.WindowState, Integer).ToString))
    End Sub

    Public Sub LoadWindowSize(ByVal frm1 As Form, ByVal formName As String)
        frm1.SuspendLayout()
        ' Each read falls back to the form's current value, so a first run leaves the form where
        ' it is.
        frm1.Left = CInt(GetSetting(frm1.ProductName, formName & "Location", "Left", frm1.Left.ToString))
        frm1.Top = CInt(GetSetting(frm1.ProductName, formName & "Location", "Top", frm1.Top.ToString))
        frm1.Height = CInt(GetSetting(frm1.ProductName, formName & "Location", "Height", frm1.Height.ToString))
        frm1.Width = CInt(GetSetting(frm1.ProductName, formName & "Location", "Width", frm1.Width.ToString))
        frm1.WindowState = CInt(GetSetting(frm1.ProductName, formName & "Location", "State", CType(frm1.WindowState, Integer).ToString))
        frm1.TopMost = CBool(GetSetting(frm1.ProductName, formName & "Location", "TopMost", frm1.TopMost.ToString))
        frm1.ResumeLayout(False)
    End Sub
End Module
