' Opens a compiled HTML help file through the HtmlHelpA entry point of hhctrl.ocx, showing its
' contents panel with no owner window.
Option Strict On
Option Explicit On
Module Help
    Const HH_DISPLAY_TOC As Short = &H1 'display contents panel only
    Private Declare Function HTMLHelp_BaseCall Lib "hhctrl.ocx" Alias "HtmlHelpA" (ByVal hWnd As IntPtr, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As IntPtr) As IntPtr
    Public Sub ShowHTMLHelp(ByVal filename As String)
        Dim intRet As IntPtr = HTMLHelp_BaseCall(IntPtr.Zero, filename, HH_DISPLAY_TOC, IntPtr.Zero)
    End Sub
End Module
