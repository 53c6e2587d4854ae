' Collects a disc number and an output folder in a modal dialog and returns them through
' DiscNumber and OutputFolder once it closes. On load the folder box is filled from the saved
' options; if none is saved, a Temp folder beside the executable is used and saved at once. OK
' stores both values in the options and closes with OK, while Cancel empties them, so callers
' should check DialogResult before reading them.
Imports System.IO
Imports MP3GToolz4.Utilities

Public Class dRipCDG
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private _DiscNumber As String = ""
    Public Property DiscNumber() As String
        Get
            Return _DiscNumber
        End Get
        Set(ByVal Value As String)
            _DiscNumber = Value
        End Set
    End Property

    Private _OutputFolder As String = ""
    Public Property OutputFolder() As String
        Get
            Return _OutputFolder
        End Get
        Set(ByVal Value As String)
            _OutputFolder = Value
        End Set
    End Property

    Private Sub dRipCDG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim optClass As New ConfigOptions.ToolzOptions
        Dim strApp As String
        Dim strOut, strTmp As String

        ' The default folder is built from the executable's directory, which is made to end in a
        ' backslash before Temp is appended.
        strApp = Path.GetDirectoryName(Application.ExecutablePath)
        If Not strApp.EndsWith("\") Then
            strApp = strApp & "\"
        End If
        strTmp = strApp & "\Temp"

        optClass.LoadOptions()

        strOut = optClass.LastOutputFolder

        TextBox2.Text = strOut

        ' default this to our temp folder
        If TextBox2.Text = "" Then
            optClass.LastOutputFolder = strTmp
            TextBox2.Text = strTmp

            optClass.SaveOptions()
        End If

    End Sub

    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        Dim optClass As New ConfigOptions.ToolzOptions

        optClass.LoadOptions()

        _DiscNumber = TextBox1.Text
        _OutputFolder = TextBox2.Text

        optClass.LastDiscNumber = _DiscNumber
        optClass.LastOutputFolder = _OutputFolder

        optClass.SaveOptions()
        optClass = Nothing

        ' send OK notification
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub bCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        ' Cleared so a caller reading the properties after Cancel gets empty strings rather than
        ' earlier values.
        _DiscNumber = ""
        _OutputFolder = ""

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub bBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bBrowse.Click
        Dim strTmp As String

        ' The current box text is passed as the starting folder, and whatever the dialog returns
        ' replaces it, which re-runs the OK-button check.
        strTmp = ShowFolderDialog(TextBox2.Text, Environment.SpecialFolder.MyComputer, True, "Select output folder", Me)
        TextBox2.Text = strTmp

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' OK is enabled only while both boxes hold text, and both boxes run this test, so a folder
        ' filled in on load still leaves OK disabled until a disc number is typed.
        If (TextBox1.Text <> "") And (TextBox2.Text <> "") Then
            bOK.Enabled = True
        Else
            bOK.Enabled = False
        End If

    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        If (TextBox1.Text <> "") And (TextBox2.Text <> "") Then
            bOK.Enabled = True
        Else
            bOK.Enabled = False
        End If

    End Sub

End Class
