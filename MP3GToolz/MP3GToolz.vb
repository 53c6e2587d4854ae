' Main window code: it reads a folder or file path from the command line and asks Utility to fill
' ListBox1 with the actions that apply to it. If the list stays empty, it shows a welcome text and
' re-registers the Explorer extensions instead. Start runs ProcessActions on the UI thread, which
' passes the selected caption's action and the path in lPath.Tag to Utility. Progress comes back
' through UtilityStatus, which fills the progress bars and the log ListView and returns the cancel
' flag on each call. "Play Audio+G" instead unzips into a Temp folder beside the executable, opens
' the player and polls it with Timer1. Closing writes the log beside the executable, shuts the
' player library down and empties that Temp folder.
Option Strict On
Option Explicit On 
Imports System.IO
Imports MP3GToolz4.Utilities
Imports MP3GToolz4.Utilities.ConfigOptions

Public Class MP3GToolz
    ''' <summary>
    ''' Assigned only in PlayAudioG; Timer1_Tick skips its work while this is still Nothing.
    ''' </summary>
    Private Player As ZenviMex.IxneVo.iFilePlayer
    Private Equalizer As New ZenviMex.IxneVo.Equalizer()
    Private FCDGVis As fVis
    ''' <summary>
    ''' Utility reports all progress through UtilityStatus, and MP3GToolz_Load hands it this form's
    ''' window handle before anything else uses it.
    ''' </summary>
    Private Utility As New ToolzActions(AddressOf UtilityStatus)

    Private IsSearching As Boolean = False
    Private TotalParts As Integer = 1
    Private CurrentPart As Integer = 1
    Private CurrentPercent As Integer = 0

    ''' <summary>
    ''' Set only here, when the form is created, so the elapsed time in FinishUpProgress counts from
    ''' form creation.
    ''' </summary>
    Private StartTime As DateTime = Now

    ''' <summary>
    ''' Set True by the Cancel branch of bStart_Click and cleared by ProcessActions. Both progress
    ''' callbacks copy it into their ByRef cancelFlag, which is how a cancel reaches the running
    ''' operation.
    ''' </summary>
    Private _CancelFlag As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        LogFileText = Now.ToShortDateString & " " & Now.ToLongTimeString & " " & Application.ProductName & " (Version " & Application.ProductVersion & ")" & vbNewLine

    End Sub

    ''' <summary>
    ''' Holds the caption picked in ProcessActions, then the latest operation name from
    ''' UtilityStatus; the log file records its final value as the selected action.
    ''' </summary>
    Private CurrentAction As String = ""
    ''' <summary>
    ''' Starts with the timestamped header from the constructor; MP3GToolz_Closing adds the action
    ''' and the log rows and writes it out.
    ''' </summary>
    Private LogFileText As String

    Private Sub MP3GToolz_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form stays hidden while panels are docked and positioned, and is shown again
            ' only after it has been centred.
            Me.Visible = False
            Utility.FormHandle = Me.Handle
            pStatus.Visible = False
            pStatus.Dock = DockStyle.Top
            pPlay.Visible = False
            pPlay.Dock = DockStyle.Top
            pBackground.Dock = DockStyle.Top
            Me.LoadVersion()
            pMain.Visible = True
            pMain.Location = New Point(316, 52)
            lWhat.Left = ListBox1.Left
            lWhat.Top = ListBox1.Top - lWhat.Height
            ' Argument 0 is the executable itself, so a length of 1 means no path was given. With
            ' 2 arguments the second is the path; with 3 the third is used and the second is
            ' ignored. With more than 3 no path is processed, but lPath is still shown.
            If Environment.GetCommandLineArgs.Length = 1 Then
                lPath.Visible = False
            Else
                If Environment.GetCommandLineArgs.Length = 2 Then
                    Me.ProcessCommandLine(Environment.GetCommandLineArgs(1))
                Else
                    If Environment.GetCommandLineArgs.Length = 3 Then
                        Me.ProcessCommandLine(Environment.GetCommandLineArgs(2))
                    End If
                End If
                lPath.Visible = True
            End If
            lnkWebsite.Left = pMain.Left + pMain.Width - lnkWebsite.Width
            lPath.Left = pMain.Left + pMain.Width - lPath.Width
            ' ProcessActions reads Items(SelectedIndex), so a selection must exist before Start
            ' can be used.
            If ListBox1.Items.Count > 0 Then
                ListBox1.SelectedIndex = 0
            End If
            ' Centres on the primary screen's working area: a 1920-wide area and a 600-wide form
            ' give Left = 960 - 300 = 660.
            Me.Left = CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width / 2 - Me.Width / 2)
            Me.Top = CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height / 2 - Me.Height / 2)
            Me.Visible = True
            ' An empty list means no path was given or Utility added no action for it, so the
            ' welcome text replaces the action list.
            If ListBox1.Items.Count = 0 Then
                bStart.Visible = False
                pMain.Visible = False
                lDesc.Left = pMain.Left + 7
                lDesc.Width = pMain.Width - 7
                lDesc.Text = "Welcome to MP3+G Toolz .NET 4." & vbNewLine & vbNewLine & _
                "This software is used exclusively from the Windows Explorer." & vbNewLine & vbNewLine & _
                "To use this software, right-click on a folder in Explorer and choose ""MP3+G Toolz .NET 4""." & vbNewLine & vbNewLine & _
                "For Help, click the Help button below..."


                lnkWebsite.Left = lDesc.Left + lDesc.Width - lnkWebsite.Width
                lDesc.Visible = True
                PicAd4.Left = lDesc.Left
                PicAd4.Visible = True
                Application.DoEvents()
                ' With exactly one argument that is not "/Unregister", the extensions are removed
                ' and registered again; "/Unregister" only removes them; any other argument count
                ' also re-registers.
                If Environment.GetCommandLineArgs.Length = 2 Then
                    If Not Environment.GetCommandLineArgs(1) = "/Unregister" Then
                        Utility.UnregisterExtensions()
                        Utility.RegisterExtensions()
                    Else
                        If Environment.GetCommandLineArgs(1) = "/Unregister" Then
                            Utility.UnregisterExtensions()
                        End If
                    End If
                Else
                    Utility.UnregisterExtensions()
                    Utility.RegisterExtensions()
                End If
            Else
                bStart.Visible = True
                pMain.Visible = True
                lDesc.Visible = False
                PicAd4.Visible = False
                Try
                    ListBox1.Focus()
                Catch ex As System.Exception
                End Try

            End If
            ' When IsCDRip is True, the item at index 2 is selected and started at once, as if
            ' Start were clicked.
            If IsCDRip Then
                ListBox1.SelectedIndex = 2
                Call bStart_Click(sender, e)
            End If
        Catch ex As System.Exception
            ' Rethrows with the full text of the original exception, stack trace included, as the
            ' new message.
            Throw New System.Exception(ex.ToString)
        End Try
    End Sub


    Private Sub MP3GToolz_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' The log file is written only when at least one log row exists.
        If ListView1.Items.Count > 0 Then
            If LogFileText.Length > 0 Then
                LogFileText += "Selected Action: " & CurrentAction & vbNewLine & vbNewLine
                Dim i As Integer
                ' Each row contributes its time column and message column, joined and trimmed, for
                ' example "  12:01:05 Operation Complete".
                For i = 0 To ListView1.Items.Count - 1
                    LogFileText += "  " & (ListView1.Items(i).SubItems(1).Text & " " & ListView1.Items(i).SubItems(2).Text).Trim & vbNewLine
                Next
                ' Written next to the executable under its full name plus ".Log.txt", e.g.
                ' Tool.exe gives Tool.exe.Log.txt.
                TextFiles.WriteTextFile(Application.ExecutablePath & ".Log.txt", LogFileText)
            End If
        End If

        ZenviMex.IxneVo.FilePlayerFactory.TerminateBass()

        ' Builds the same Temp path as PlayAudioG, e.g. C:\Apps\Tool.exe gives C:\Apps\Temp\, so
        ' files unpacked for playback are removed on exit.
        Dim DestFolderVid As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
        If Not DestFolderVid.EndsWith("\") Then DestFolderVid += "\"
        DestFolderVid += "Temp\"

        Call CleanupTempFolder(DestFolderVid)
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        Call bStart_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Rows are deselected as soon as they are selected, so the log never keeps a highlighted row.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        If ListView1.SelectedItems.Count > 0 Then
            ListView1.SelectedItems.Clear()
        End If
    End Sub

    Private Sub lnkWebsite_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkWebsite.LinkClicked
        System.Diagnostics.Process.Start(Me.lnkWebsite.Text)
    End Sub

    Private Sub bCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        ' Closing first runs MP3GToolz_Closing (log file and Temp cleanup), and then the
        ' application exits.
        Me.Close()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' One button serves as both Start and Cancel, and its caption decides which. The Cancel branch
    ''' can run mid-operation only because the progress callbacks call Application.DoEvents while
    ''' ProcessActions is still on the stack.
    ''' </summary>
    Private Sub bStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bStart.Click
        If bStart.Text = "&Start" Then
            pBackground.Visible = False
            pStatus.Dock = DockStyle.Top
            PictureBox1.Dock = DockStyle.None
            PictureBox1.Top = pStatus.Height
            PictureBox1.Left = 0
            PictureBox1.Width = Me.ClientSize.Width
            PictureBox1.Height = 2
            pStatus.Visible = True
            bOptions.Enabled = False
            bAbout.Enabled = False
            bHelp.Enabled = False
            ' Close stays disabled during a run, so the only way out is Cancel, which lets the
            ' operation stop at its next callback.
            bCancel.Enabled = False
            bStart.Text = "&Cancel"
            ' Escape now triggers bStart, which at this point means Cancel.
            Me.CancelButton = bStart
            Me.AcceptButton = Nothing
            lHeader.Text = CStr(ListBox1.Items(ListBox1.SelectedIndex))
            Application.DoEvents()
            ProcessActions()
        Else
            ' The operation is not stopped here: it sees _CancelFlag at its next progress
            ' callback. Start is left disabled after a run ends, both here and in
            ' FinishUpProgress.
            bStart.Text = "&Start"
            Me.CancelButton = bCancel
            Me.AcceptButton = bStart
            bCancel.Enabled = True
            bStart.Enabled = False
            _CancelFlag = True
            AddToLogText("Operation Cancelled By User")
        End If
    End Sub

    Private Sub bOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOptions.Click
        Try
            ' Shown modally and disposed as soon as it closes.
            Dim dlgOptions As New Options
            Dim result As DialogResult = dlgOptions.ShowDialog(Me)
            dlgOptions.Dispose()
            dlgOptions = Nothing
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        Finally
        End Try
    End Sub

    Private Sub bAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAbout.Click
        Dim dlgAbout As New ZenviMex.AppBlocks.WindowsForms.AboutDialog
        Try
            dlgAbout.Assm = System.Reflection.Assembly.GetEntryAssembly
            dlgAbout.AboutBox(Me, Application.ExecutablePath, Application.ProductName, True)
        Catch ex As System.Exception

        End Try

        dlgAbout = Nothing
    End Sub

    Private Sub bHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bHelp.Click
        Dim F As New ZenviMex.AppBlocks.WindowsForms.File
        ' The help file is looked up in the executable's own folder.
        Help.ShowHTMLHelp(F.FixPath(F.GetPath(Application.ExecutablePath)) + "MP3GToolz.chm")
        F = Nothing
    End Sub

    ''' <summary>
    ''' Quotes are stripped from the argument. The path is kept in both lPath.Text for display and
    ''' lPath.Tag, and the Tag is what ProcessActions and PlayAudioG pass on.
    ''' </summary>
    Private Sub ProcessCommandLine(ByVal command As String)
        Dim cmd As String = command.Replace("""", "")
        lPath.Text = cmd
        lPath.Tag = cmd
        Utility.AddListItems(cmd, ListBox1)
    End Sub

#Region "AddListItems"

    ''' <summary>
    ''' Each caption must match a Case label in ProcessActions exactly, since the selected text
    ''' alone picks the action.
    ''' </summary>
    Private Sub AddListItemsForZip()
        ListBox1.Items.Add("Play Audio+G")
        ListBox1.Items.Add("Convert Zip To Bin")
        ListBox1.Items.Add("Convert Zip To Audio+G")
        ListBox1.Items.Add("Cleanup the Filename")
    End Sub

    Private Sub AddListItemsForCDDrive()
        ListBox1.Items.Add("Convert CD+G To Bin")
        ListBox1.Items.Add("Convert CD+G To Audio+G")
        ListBox1.Items.Add("Convert CD+G To Zip")
    End Sub

    Private Sub AddListItemsForFolder()
        ListBox1.Items.Add("Convert Zip To Bin")
        ListBox1.Items.Add("Convert Audio+G To Bin")
        ListBox1.Items.Add("Convert Bin To Zip")
        ListBox1.Items.Add("Convert Audio+G To Zip")
        ListBox1.Items.Add("Convert Zip To Audio+G")
        ListBox1.Items.Add("Convert Bin To Audio+G")
        ListBox1.Items.Add("Rename Files from Internet")
        ListBox1.Items.Add("Create Cue/Text File")
        ListBox1.Items.Add("Cleanup the Filenames")
    End Sub

#End Region

    Private Sub LoadVersion()
        lVersion.Text = "Version " & Application.ProductVersion
        ' Centres the label on x = 86: a 60-pixel-wide label gets Left = 56.
        lVersion.Left = CInt(86 - lVersion.Width / 2)
        lVersion.Top = 196
    End Sub

    ''' <summary>
    ''' Looks up the Win32_LogicalDisk instance keyed by driveLetter, e.g. "D:", and returns its
    ''' DriveType number as text for GetDriveTypeString.
    ''' </summary>
    Private Function GetDriveType(ByVal driveLetter As String) As String
        Dim disk As New System.Management.ManagementObject("Win32_Logicaldisk=""" & driveLetter & """")
        GetDriveType = disk.Properties.Item("driveType").Value.ToString()
    End Function

    Public Function GetDriveTypeString(ByVal inType As String) As String
        ' Codes follow Win32_LogicalDisk.DriveType; "0" and anything unlisted give "Unknown".
        Select Case inType
            Case "1"
                Return "No Root"
            Case "2"
                Return "Removable"
            Case "3"
                Return "Local Disk"
            Case "4"
                Return "Network"
            Case "5"
                Return "CD/DVD"
            Case "6"
                Return "RAMDrive"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Each log row has an empty first column with image 0, the time, and the message. The -2, -3
    ''' and -4 codes in UtilityStatus overwrite the message column of the newest row.
    ''' </summary>
    Public Sub AddToLogText(ByVal logText As String)
        Dim lItem As New ListViewItem
        lItem.ImageIndex = 0
        lItem.Text = ""
        lItem.SubItems.Add(" " & Now.ToLongTimeString)
        lItem.SubItems.Add(logText)
        ListView1.SuspendLayout()
        ListView1.Items.Add(lItem)
        ListView1.ResumeLayout()
        lItem = Nothing

        ' Scrolls to the row just added, then refits the column widths to the new text.
        ListView1.EnsureVisible(ListView1.Items.Count - 1)
        mListview.lvwAutofitColumnWidth(ListView1, ListView1.Handle)
    End Sub

    ''' <summary>
    ''' Tries mp3, ogg, wav, raw and wma in that order and returns the first file that exists, or ""
    ''' when none does. The whole path is lower-cased and every ".zip" in it is replaced, e.g.
    ''' "C:\Songs\Track.ZIP" is checked as "c:\songs\track.mp3" first.
    ''' </summary>
    Private Function GetAudioFile(ByVal filename As String) As String
        Dim F As New ZenviMex.AppBlocks.WindowsForms.File
        Dim Ret As String = ""

        Ret = filename.ToLower.Replace(".zip", ".mp3")
        If IO.File.Exists(Ret) Then Return Ret

        Ret = filename.ToLower.Replace(".zip", ".ogg")
        If IO.File.Exists(Ret) Then Return Ret

        Ret = filename.ToLower.Replace(".zip", ".wav")
        If IO.File.Exists(Ret) Then Return Ret

        Ret = filename.ToLower.Replace(".zip", ".raw")
        If IO.File.Exists(Ret) Then Return Ret

        Ret = filename.ToLower.Replace(".zip", ".wma")
        If IO.File.Exists(Ret) Then Return Ret

        Ret = ""
        Return Ret
    End Function


#Region "Status Indicator"

    ''' <summary>
    ''' Forces both bars to 100% whatever the last reported value was, then returns the buttons to
    ''' the idle layout.
    ''' </summary>
    Public Sub FinishUpProgress()
        ' The right edge of lTemp is the anchor for right-aligned labels: Left 200 and Width 100
        ' give 300, so a 40-wide label moves to 260.
        Dim current As Integer = lTemp.Left + lTemp.Width
        ProgressBar1.Value = 100
        ProgressBar2.Value = 100
        ' Whole seconds since StartTime: 75 seconds shows as "00:01:15".
        lElapsed.Text = "Elapsed Time: " & TimeSpan.FromSeconds(DateDiff(Microsoft.VisualBasic.DateInterval.Second, StartTime, Now)).ToString
        lProgressitem.Text = ProgressBar1.Value.ToString & "%"
        lProgressTot.Text = ProgressBar2.Value.ToString & "%"
        'Align the labels on the right side
        lProgressitem.Left = current - lProgressitem.Width
        lProgressTot.Left = current - lProgressTot.Width
        lElapsed.Left = current - lElapsed.Width
        Me.Text = Application.ProductName
        ' A cancelled run ends without the "Operation Complete" row, so the last row is the cancel
        ' notice.
        If Not _CancelFlag Then AddToLogText("Operation Complete")
        bStart.Text = "&Start"
        Me.CancelButton = bCancel
        Me.AcceptButton = bStart
        bCancel.Enabled = True
        bStart.Enabled = False
        bAbout.Enabled = True
    End Sub

#End Region

#Region "ProcessActions"

    ''' <summary>
    ''' Slashes become dashes, double quotes become single quotes, and the other characters Windows
    ''' forbids in names are dropped; e.g. "AC/DC: Back?" becomes "AC-DC Back".
    ''' </summary>
    Private Function RemoveInvalidCharFromFile(ByVal filename As String) As String
        Dim retString As String = filename
        'Replace all slashes with dash
        retString = retString.Replace("\", "-")
        retString = retString.Replace("/", "-")
        retString = retString.Replace("""", "'")
        'Remove restricted chars
        retString = retString.Replace(":", "")
        retString = retString.Replace("<", "")
        retString = retString.Replace(">", "")
        retString = retString.Replace("|", "")
        retString = retString.Replace("*", "")
        retString = retString.Replace("?", "")
        Return retString
    End Function


    ''' <summary>
    ''' Reads the named column of the first row of the first table, returning Nothing when there is
    ''' no dataset or no row.
    ''' </summary>
    Private Function GetDSField(ByVal fieldName As String, ByRef ds As DataSet) As String
        If ds Is Nothing Then Return Nothing
        If ds.Tables(0).Rows.Count = 0 Then Return Nothing
        If ds.Tables(0).Rows(0)(fieldName) Is Nothing Then Return Nothing
        Return CStr(ds.Tables(0).Rows(0)(fieldName))
    End Function

#End Region

    ''' <summary>
    ''' The dialog's result is not checked; the outcome depends only on the options it saved.
    ''' Returns True only when a disc number is set and the output folder is non-empty and either
    ''' exists or could be created; an empty folder setting returns False.
    ''' </summary>
    Private Function GrabCDGOutputOptions() As Boolean
        Dim RetVal As Boolean = False

        Dim dlg As New dRipCDG
        Dim options As New ToolzOptions
        Dim Res As DialogResult = dlg.ShowDialog(Me)

        options.LoadOptions()  'used to set the DiscNumber

        If options.LastDiscNumber = "" Then Return RetVal

        If options.LastOutputFolder <> "" Then
            If Not IO.Directory.Exists(options.LastOutputFolder) Then
                Try
                    IO.Directory.CreateDirectory(options.LastOutputFolder)
                Catch ex As System.Exception
                    RetVal = False
                    options = Nothing
                    Return RetVal
                End Try
                RetVal = True
            Else
                RetVal = True
            End If
        End If

        options = Nothing
        Return RetVal
    End Function

#Region "UtilityStatus => Status Handler for the Utility class to return status info"

    ''' <summary>
    ''' Progress protocol used by Utility: a filePercent of 0 or more is normal progress with a
    ''' ByRef cancel reply, and negative values are control codes. Both percentages are assigned to
    ''' progress bars, so they must stay within the bars' range.
    ''' </summary>
    Public Sub UtilityStatus(ByVal filePercent As Integer, ByVal totalPercent As Integer, _
                                ByVal operation As String, ByVal elapsedTime As String, _
                                ByRef cancelFlag As Boolean)


        Dim current As Integer = lTemp.Left + lTemp.Width

        If filePercent > -1 Then
            ' The log gets one row per change of operation name, not one per progress call.
            If CurrentAction <> operation Then
                CurrentAction = operation
                AddToLogText(operation)
            End If
            If ProgressBar1.Value <> filePercent Then
                ProgressBar1.Value = filePercent
                lProgressitem.Text = filePercent.ToString & "%"
            End If
            If ProgressBar2.Value <> totalPercent Then
                ProgressBar2.Value = totalPercent
                lProgressTot.Text = totalPercent.ToString & "%"
                Me.Text = totalPercent.ToString & "% - " & Application.ProductName
            End If
            If Not lElapsed.Text = "Elapsed Time: " & elapsedTime Then
                lElapsed.Text = "Elapsed Time: " & elapsedTime
            End If
            'Align the labels on the right side
            lProgressitem.Left = current - lProgressitem.Width
            lProgressTot.Left = current - lProgressTot.Width
            lElapsed.Left = current - lElapsed.Width
            ' Hands the current cancel state back to the caller on every progress report.
            cancelFlag = _CancelFlag
            ' Pumps pending window messages here, which keeps the form painting and lets a Cancel
            ' click be handled during the run.
            Application.DoEvents()
        Else
            ' -999 is ignored. -1 starts a new stage: it sets the overall bar, logs the operation
            ' and shows it as the header. -2 replaces the message of the newest log row. -3 and -4
            ' write search progress and the final file count there. -5 does nothing. Codes -2 to
            ' -4 expect at least one log row to exist.
            If filePercent = -999 Then
            ElseIf filePercent = -1 Then
                ProgressBar2.Value = totalPercent
                lProgressTot.Text = totalPercent.ToString & "%"
                Me.Text = totalPercent.ToString & "% - " & Application.ProductName
                AddToLogText(operation)
                lHeader.Text = operation
            ElseIf filePercent = -2 Then
                'Current log item
                ListView1.Items(ListView1.Items.Count - 1).SubItems(2).Text = operation
            ElseIf filePercent = -3 Then
                'Search Update
                ListView1.Items(ListView1.Items.Count - 1).SubItems(2).Text = "Searching: " & operation & ", found " & totalPercent.ToString & " file(s)."
            ElseIf filePercent = -4 Then
                'Search Completion
                ListView1.Items(ListView1.Items.Count - 1).SubItems(2).Text = "Search complete. Found " & totalPercent.ToString & " file(s)."
            ElseIf filePercent = -5 Then
                'Nothing yet
            End If
        End If
    End Sub

#End Region

    Public Sub ProcessActions()
        Dim Action As String = CStr(ListBox1.Items(ListBox1.SelectedIndex))
        CurrentAction = Action
        lHeader.Text = CurrentAction
        ' Cleared before each run, so an earlier cancel does not stop this one.
        _CancelFlag = False
        Application.DoEvents()

        ' An unmatched caption runs nothing and goes straight to FinishUpProgress. For the CD+G
        ' cases, a False from GrabCDGOutputOptions likewise skips the action but still finishes
        ' up.
        Select Case Action
            Case "Convert Zip To Bin"
                Utility.ProcessAction(ToolzActions.defAction.Zip_To_Bin, CStr(lPath.Tag))
            Case "Convert Audio+G To Bin"
                Utility.ProcessAction(ToolzActions.defAction.AudioG_To_Bin, CStr(lPath.Tag))
            Case "Convert Zip To Audio+G"
                Utility.ProcessAction(ToolzActions.defAction.Zip_To_AudioG, CStr(lPath.Tag))
            Case "Convert CD+G To Bin"
                If GrabCDGOutputOptions() = True Then
                    Utility.ProcessAction(ToolzActions.defAction.CDG_To_Bin, CStr(lPath.Tag))
                End If
            Case "Convert CD+G To Audio+G"
                If GrabCDGOutputOptions() = True Then
                    Utility.ProcessAction(ToolzActions.defAction.CDG_To_AudioG, CStr(lPath.Tag))
                End If
            Case "Convert CD+G To Zip"
                If GrabCDGOutputOptions() = True Then
                    Utility.ProcessAction(ToolzActions.defAction.CDG_To_Zip, CStr(lPath.Tag))
                End If
            Case "Convert Bin To Zip"
                Utility.ProcessAction(ToolzActions.defAction.Bin_To_Zip, CStr(lPath.Tag))
            Case "Convert Bin To Audio+G"
                Utility.ProcessAction(ToolzActions.defAction.Bin_To_AudioG, CStr(lPath.Tag))
            Case "Convert Audio+G To Zip"
                Utility.ProcessAction(ToolzActions.defAction.AudioG_To_Zip, CStr(lPath.Tag))
            Case "Cleanup the Filename"
                Utility.ProcessAction(ToolzActions.defAction.Cleanup_Filename, CStr(lPath.Tag))
            Case "Cleanup the Filenames"
                Utility.ProcessAction(ToolzActions.defAction.Cleanup_Filenames, CStr(lPath.Tag))
            Case "Play Audio+G"
                ' PlayAudioG closes out the status itself before the player panel is shown.
                PlayAudioG()
                Exit Sub
            Case "Create Cue/Text File"
                Utility.ProcessAction(ToolzActions.defAction.Create_Cue_And_Text_Files, CStr(lPath.Tag))
            Case "Rename Files from Internet"
                Utility.ProcessAction(ToolzActions.defAction.Rename_Files_From_Internet, CStr(lPath.Tag))
            ' The update check gets a fixed web address instead of the selected path, and the
            ' application exits right after it, without FinishUpProgress.
            Case "Check for an update to this software"
                Utility.ProcessAction(ToolzActions.defAction.Check_For_Internet_Update, "http://www.vendor.example/")
                Application.Exit()
                Exit Sub
        End Select
        FinishUpProgress()
    End Sub

#Region "Play Audio+G Files"

    ''' <summary>
    ''' Creates the folder if it is missing, then deletes only its top-level files. Subfolders are
    ''' left alone, and a file that cannot be deleted is skipped so the rest are still tried.
    ''' </summary>
    Private Sub CleanupTempFolder(ByVal folder As String)
        If Not System.IO.Directory.Exists(folder) Then System.IO.Directory.CreateDirectory(folder)
        Dim DestFiles() As String
        DestFiles = System.IO.Directory.GetFiles(folder)

        Dim idx As Integer
        For idx = 0 To DestFiles.Length - 1
            Try
                ' File.Delete fails on read-only files, so attributes are reset to Normal first.
                System.IO.File.SetAttributes(DestFiles(idx), FileAttributes.Normal)
                System.IO.File.Delete(DestFiles(idx))
            Catch ex As System.Exception
                'file probably still in use or mp3+g doesn't have permissions to delete it.
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Audio file produced by UnzipForPlay, opened by the player in PlayAudioG.
    ''' </summary>
    Dim _PlayFilename As String = ""
    Dim IsCDRip As Boolean = False

    ''' <summary>
    ''' Order matters: empty Temp, unzip, open the display window, initialise the player library
    ''' before OpenFile, attach the display before Load, switch to the player panel, then play and
    ''' start Timer1 polling.
    ''' </summary>
    Private Sub PlayAudioG()
        Dim DestFolderVid As String = IO.Path.GetDirectoryName(Application.ExecutablePath)
        If Not DestFolderVid.EndsWith("\") Then DestFolderVid += "\"
        DestFolderVid += "Temp\"

        ' A fresh folder is created, or an existing one is emptied so files from an earlier
        ' playback are cleared.
        If Not IO.Directory.Exists(DestFolderVid) Then
            Try
                IO.Directory.CreateDirectory(DestFolderVid)
            Catch ex As System.Exception
            End Try
        Else
            Call CleanupTempFolder(DestFolderVid)
        End If


        ' Unzip progress is reported through UnzipPlayHandler. AudioFilename is read only after
        ' UnzipForPlay has returned.
        Dim singleOp As New ZipToAudio(AddressOf UnzipPlayHandler)
        singleOp.ZipFilename = CStr(lPath.Tag)
        singleOp.UnzipForPlay(DestFolderVid)
        _PlayFilename = singleOp.AudioFilename

        RegisterKaraokeDX()

        FCDGVis = New fVis
        FCDGVis.Show()
        ' Moves the display window to the first secondary screen, if there is one, then
        ' reactivates this form so it keeps the focus.
        Me.MoveDisplayToSecondary(CType(FCDGVis, Form))
        Me.Activate()

        ZenviMex.IxneVo.FilePlayerFactory.InitBass()
        Player = ZenviMex.IxneVo.FilePlayerFactory.OpenFile(_PlayFilename)
        Player.VideoOutput = FCDGVis.picVis
        Player.Load()

        ' Resets the status area and buttons before the status panel is swapped for the player
        ' panel.
        FinishUpProgress()

        pBackground.Visible = False
        pStatus.Visible = False
        pPlay.Dock = DockStyle.Fill

        pPlay.Visible = True

        Player.Play()
        ' From here Timer1_Tick keeps the time label and the play, stop, volume and EQ controls in
        ' step with the player.
        Timer1.Enabled = True
    End Sub

    Private Sub pQuickHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pQuickHelp.Click
        ' Opens beside the right edge of this form, 300 pixels wide and as tall as this form.
        Dim fHelp As New fQuickHelp
        fHelp.Left = Me.Left + Me.Width
        fHelp.Top = Me.Top
        fHelp.Width = 300
        fHelp.Height = Me.Height
        fHelp.Show()
    End Sub

    Private Sub PicAd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicAd.Click
        System.Diagnostics.Process.Start(CStr(PicAd.Tag))
    End Sub

    Private Sub PicAd2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start(CStr(PicAd.Tag))
    End Sub

    ''' <summary>
    ''' PicAd3 and PicAd4 open the same target as PicAd, which is stored in PicAd.Tag.
    ''' </summary>
    Private Sub PicAd3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicAd3.Click
        System.Diagnostics.Process.Start(CStr(PicAd.Tag))
    End Sub

    Private Sub PicAd4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicAd4.Click
        System.Diagnostics.Process.Start(CStr(PicAd.Tag))
    End Sub

    Private Sub RegisterKaraokeDX()
    End Sub

    ''' <summary>
    ''' Same display logic as the progress branch of UtilityStatus, but the overall bar follows the
    ''' TotalPercent field instead of a parameter, and no operation name or elapsed time is shown.
    ''' </summary>
    Public Sub UnzipPlayHandler(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
        Dim current As Integer = lTemp.Left + lTemp.Width

        If ProgressBar1.Value <> filePercent Then
            ProgressBar1.Value = filePercent
            lProgressitem.Text = filePercent.ToString & "%"
        End If
        If ProgressBar2.Value <> TotalPercent Then
            ProgressBar2.Value = TotalPercent
            lProgressTot.Text = TotalPercent.ToString & "%"
            Me.Text = TotalPercent.ToString & "% - " & Application.ProductName
        End If
        'Align the labels on the right side
        lProgressitem.Left = current - lProgressitem.Width
        lProgressTot.Left = current - lProgressTot.Width
        lElapsed.Left = current - lElapsed.Width
        cancelFlag = _CancelFlag
        Application.DoEvents()
    End Sub

    Dim TotalPercent As Integer = 0

#End Region

#Region "CDG Player"


    ''' <summary>
    ''' Polled state: while the stream runs, Play is disabled and Stop is enabled; otherwise the
    ''' reverse, with "Stopped" shown.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Player Is Nothing Then Exit Sub
        Dim pos As Double = 0
        Dim len As Double = 0
        Me.TurnOnOffPlayerStuff()
        If Player.StreamState = ZenviMex.IxneVo.iFilePlayer.FilePlayState.Running Then
            bPlay.Enabled = False
            bStop.Enabled = True
            pos = Player.StreamPosition
            len = Player.StreamLength
            ' TimeSpan text is "hh:mm:ss[.fffffff]" and Substring(3, 5) keeps "mm:ss", so hours
            ' are not shown. For a position of 75.5 s and a length of 200 s the label reads
            ' "+01:15 -02:04  03:20".
            lTime.Text = "+" & TimeSpan.FromSeconds(pos).ToString.Substring(3, 5) & " -" & TimeSpan.FromSeconds(len - pos).ToString.Substring(3, 5) & "  " & TimeSpan.FromSeconds(len).ToString.Substring(3, 5)
        Else
            bPlay.Enabled = True
            bStop.Enabled = False
            lTime.Text = "Stopped"
        End If
    End Sub

    ''' <summary>
    ''' The player is loaded again before each play because bStop_Click closes it.
    ''' </summary>
    Private Sub bPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlay.Click
        Player.VideoOutput = FCDGVis.picVis
        Player.Load()
        Player.Play()
    End Sub

    Private Sub bStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bStop.Click
        ' Stop is followed by Close, so the next Play has to go through Load again.
        Player.Stop()
        Player.Close()
    End Sub

    ''' <summary>
    ''' The volume and EQ controls are usable only while the stream runs; their enabled state
    ''' changes only when the run state changes.
    ''' </summary>
    Private Sub TurnOnOffPlayerStuff()
        If Player.StreamState = ZenviMex.IxneVo.iFilePlayer.FilePlayState.Running Then
            If pEQ.Enabled = False Then
                tbVolume.Enabled = True
                pEQ.Enabled = True
            End If
        Else
            If pEQ.Enabled = True Then
                tbVolume.Enabled = False
                pEQ.Enabled = False
            End If
        End If
    End Sub

#End Region

    Private Sub lnkKeyReset_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkKeyReset.LinkClicked
        ' Resets both the slider and the player's key to 0, keeping the two in step.
        tbKey.Value = 0
        Player.AudioKey = CShort(tbKey.Value)
    End Sub

    Private Sub tbKey_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbKey.Scroll
        ' The slider value is passed to the player as a Short.
        Player.AudioKey = CShort(tbKey.Value)
    End Sub

    Private Sub tbVolume_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbVolume.Scroll
        Player.StreamVolume = CShort(tbVolume.Value)
    End Sub

    ''' <summary>
    ''' Uses the first screen that is not primary. Bounds are set to its working area before
    ''' maximizing, so the window maximizes on that screen. With a single screen the form is left
    ''' where it is.
    ''' </summary>
    Private Sub MoveDisplayToSecondary(ByRef formDesc As Form)
        Dim i As Integer
        For i = 0 To Screen.AllScreens.Length - 1
            If Not Screen.AllScreens(i).Primary Then
                formDesc.Left = Screen.AllScreens(i).WorkingArea.Left
                formDesc.Top = Screen.AllScreens(i).WorkingArea.Top
                formDesc.Width = Screen.AllScreens(i).WorkingArea.Width
                formDesc.Height = Screen.AllScreens(i).WorkingArea.Height
                formDesc.WindowState = System.Windows.Forms.FormWindowState.Maximized
                Exit For
            End If
        Next
    End Sub

End Class 'MP3GToolz
