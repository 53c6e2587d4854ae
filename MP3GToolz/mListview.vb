Option Strict On
Option Explicit On
Imports System.Windows.Forms
Module mListview

    'Constants pertaining to the problem
    Private Const LVM_FIRST As Integer = &H1000
    Private Const LVM_SETCOLUMNWIDTH As Integer = (LVM_FIRST + 30)
    Private Const LVSCW_AUTOSIZE_USEHEADER As Integer = -2


    'Send message to the Listview with parameters to resize the column.
    '<Long>&LVM_SETCOLUMNWIDTH - Message to the Listview to Set the column width.
    '<Long>ColumnNumber - Starting with 0 for the first column the number of the column to change the width of.
    '<Long>LVSCW_AUTOSIZE_USEHEADER - Used to resize the column based upon the width of the header.
    'note: LVSCW_AUTOSIZE_USEHEADER may also be used to automatically resize the column to fit the data by using the LVSCW_AUTOSIZE constant instead.
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    'Call with regular listview and picture box hWnd
    Public Sub lvwAutofitColumnWidth(ByRef lvw As System.Windows.Forms.ListView, ByVal handle As System.IntPtr)
        ' handle receives LVM_SETCOLUMNWIDTH, so it must be the handle of the list view itself.
        ' Any exception from the loop is swallowed.
        Try
            Dim lngRet As Integer
            Dim lngCntr As Integer
            ' Column widths only matter in Details view. This exit leaves the sub, so AllowDrop
            ' and ResumeLayout below are skipped too.
            If lvw.View <> View.Details Then
                Exit Sub
            End If
            lvw.SuspendLayout()
            For lngCntr = 0 To lvw.Columns.Count - 1
                ' Column numbers start at 0. LVSCW_AUTOSIZE_USEHEADER sizes each column to its
                ' header text.
                lngRet = SendMessage(handle.ToInt32, LVM_SETCOLUMNWIDTH, lngCntr, LVSCW_AUTOSIZE_USEHEADER)
            Next
        Catch ex As Exception
            'just ignore it
        End Try
        ' These run after the Try, so layout is resumed even when a message fails.
        lvw.AllowDrop = True
        lvw.ResumeLayout()
    End Sub
End Module
