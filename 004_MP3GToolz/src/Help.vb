Option Strict On
Option Explicit On
Module Help
    Const HH_DISPLAY_TOC As Short = &H1 'display contents panel only
    Private Declare Function HTMLHelp_BaseCall Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hWnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Long, ByVal dwData As Long) As Long
    Public Sub ShowHTMLHelp(ByVal filename As String)
        ' Passing 0 as the window handle leaves the help window without an owner. The returned
        ' value is not checked.
        Dim intRet As Long = HTMLHelp_BaseCall(0, filename, HH_DISPLAY_TOC, 0)
    End Sub
End Module
