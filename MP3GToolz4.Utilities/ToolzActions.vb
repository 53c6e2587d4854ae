''' <summary>
''' Runs one batch job at a time over karaoke files, chosen by a defAction value. The jobs are
''' conversions between zip, bin, audio-plus-graphics and CD+G disc tracks, filename cleanup, online
''' renaming, and cue and text file creation. ProcessAction records the action, resets the start
''' time and cancel flag, reloads options, runs a file search and waits until SearchProgress marks
''' it complete, then hands each search result to a per-file routine. Those routines set up worker
''' objects from the options and pass them callback methods, which scale each worker's percentage
''' into its share of the file's steps and report through the ST delegate, carrying the cancel flag
''' by reference. Some actions end by calling ProcessAction again on the rip output folder, and the
''' class also edits a folder context-menu command in the registry and fills a list box with the
''' actions that suit a path.
''' </summary>
Public Class ToolzActions
#Region "Declarations"

    ''' <summary>
    ''' The numeric values are fixed, and CurrentActionDesc holds one of them for a whole run so
    ''' that ReceiveSearchResults and every progress callback branch on it.
    ''' Check_For_Internet_Update is handled only in ProcessAction: it has no file spec and no
    ''' display title, and ProcessAction skips the search and the opening report for it.
    ''' </summary>
    Public Enum defAction
        Zip_To_Bin = 0
        Zip_To_AudioG = 1
        Bin_To_Zip = 2
        Bin_To_AudioG = 3
        AudioG_To_Bin = 4
        AudioG_To_Zip = 5
        CDG_To_Bin = 6
        CDG_To_Zip = 7
        CDG_To_AudioG = 8
        Cleanup_Filename = 9
        Cleanup_Filenames = 10
        Rename_Files_From_Internet = 11
        Create_Cue_And_Text_Files = 12
        Play_AudioG = 13
        Check_For_Internet_Update = 14
    End Enum

    ''' <summary>
    ''' Options are loaded here and again when each action starts, so saved changes are seen.
    ''' </summary>
    Public Sub New(ByVal EventProc As StatusHandler)
        ' ST is the only channel back to the caller; every report passes _CancelFlag by reference
        ' through it, which is how a cancel requested by the handler reaches this class.
        ST = EventProc
        TOptions = New ConfigOptions.ToolzOptions
        TOptions.LoadOptions()
    End Sub

    ''' <summary>
    ''' Set first thing in ProcessAction, including on chained calls, so a callback raised by a
    ''' worker computes progress for the action running now, not the one first picked.
    ''' </summary>
    Private CurrentActionDesc As defAction

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Maps a drive-type code held as a string to a label; the codes match the driveType that
    ''' GetDriveType returns as text, so "5" yields "CD/DVD". Any other input, including "0", an
    ''' empty string or Nothing, falls to "Unknown".
    ''' </summary>
    Public Function GetDriveTypeString(ByVal inType As String) As String
        Dim Result As String

        Select Case inType
            Case "1" : Result = "No Root"
            Case "2" : Result = "Removable"
            Case "3" : Result = "Local Disk"
            Case "4" : Result = "Network"
            Case "5" : Result = "CD/DVD"
            Case "6" : Result = "RAMDrive"
            Case Else : Result = "Unknown"
        End Select

        Return Result
    End Function

    ''' <summary>
    ''' Gives the title sent with the opening status report (code -1). Check_For_Internet_Update has
    ''' no case, so Result would stay Nothing for it, and ProcessAction never asks for that action's
    ''' title.
    ''' </summary>
    Private Function GetActionText(ByVal action As defAction) As String
        Dim Result As String

        Select Case action
            Case defAction.AudioG_To_Bin : Result = "Convert Audio+G To Bin"
            Case defAction.AudioG_To_Zip : Result = "Convert Audio+G To Zip"
            Case defAction.Bin_To_AudioG : Result = "Convert Bin To Audio+G"
            Case defAction.Bin_To_Zip : Result = "Convert Bin To Zip"
            Case defAction.CDG_To_AudioG : Result = "Convert CD+G To Audio+G"
            Case defAction.CDG_To_Bin : Result = "Convert CD+G To Bin"
            Case defAction.CDG_To_Zip : Result = "Convert CD+G To Zip"
            Case defAction.Cleanup_Filename : Result = "Cleanup Filename"
            Case defAction.Cleanup_Filenames : Result = "Cleanup Filenames"
            Case defAction.Create_Cue_And_Text_Files : Result = "Create Cue and Text Files"
            Case defAction.Play_AudioG : Result = "Play Audio+G or CD+G"
            Case defAction.Rename_Files_From_Internet : Result = "Rename Files From the Internet"
            Case defAction.Zip_To_AudioG : Result = "Convert Zip To Audio+G"
            Case defAction.Zip_To_Bin : Result = "Convert Zip To Bin"
        End Select

        Return Result
    End Function

    ''' <summary>
    ''' Elapsed time since _StartTime as "hh:mm:ss": DateDiff counts whole seconds,
    ''' TimeSpan.FromSeconds turns them into a span, and the first eight characters of its text are
    ''' kept. For 75 seconds the span prints "00:01:15"; the search-start reports call Substring(3,
    ''' 5) on this to show only "01:15".
    ''' </summary>
    Private Function GetElapsedString() As String
        Dim xRes As String
        Dim ts As TimeSpan = TimeSpan.FromSeconds(DateDiff(DateInterval.Second, _StartTime, Now))
        xRes = ts.ToString
        Return xRes.Substring(0, 8)
    End Function

    ''' <summary>
    ''' Finds the audio partner of a graphics file by trying the same folder and base name with each
    ''' audio extension in a fixed order: ogg, mp3, wav, flac, ape, wma. The first file that exists
    ''' wins, so for Song.cdg beside Song.mp3 and Song.wav the result is the .mp3 path. When none
    ''' exists StrResult is never assigned and Nothing is returned.
    ''' </summary>
    Private Function GetAudioFilenameForCDG(ByVal filename As String) As String
        Dim F As String = System.IO.Path.GetDirectoryName(filename)
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetFileName(filename))
        ' GetDirectoryName drops the trailing separator except at a drive root, where
        ' "C:\Song.cdg" gives "C:\"; the check adds one only when missing, so plain concatenation
        ' builds a valid path in both cases.
        If Not F.EndsWith("\") Then F += "\"

        Dim StrResult As String

        If System.IO.File.Exists(F + sName + ".ogg") Then
            StrResult = F + sName + ".ogg"
        ElseIf System.IO.File.Exists(F + sName + ".mp3") Then
            StrResult = F + sName + ".mp3"
        ElseIf System.IO.File.Exists(F + sName + ".wav") Then
            StrResult = F + sName + ".wav"
        ElseIf System.IO.File.Exists(F + sName + ".flac") Then
            StrResult = F + sName + ".flac"
        ElseIf System.IO.File.Exists(F + sName + ".ape") Then
            StrResult = F + sName + ".ape"
        ElseIf System.IO.File.Exists(F + sName + ".wma") Then
            StrResult = F + sName + ".wma"
        Else
            'Fail
        End If

        Return StrResult
    End Function

    ''' <summary>
    ''' Same folder and base name with a .bin extension; the file is not checked for existence,
    ''' since this names the output the bin writer creates. "D:\K\Song.cdg" gives "D:\K\Song.bin".
    ''' </summary>
    Private Function GetBinFilenameForCDG(ByVal filename As String) As String
        Dim F As String = System.IO.Path.GetDirectoryName(filename)
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetFileName(filename))
        If Not F.EndsWith("\") Then F += "\"
        Return F + sName + ".bin"
    End Function

    ''' <summary>
    ''' Builds the zip name the same way; BinToZip feeds it the graphics file name from the bin
    ''' step, so the zip lands beside the extracted graphics.
    ''' </summary>
    Private Function GetZipFilenameForCDG(ByVal filename As String) As String
        Dim F As String = System.IO.Path.GetDirectoryName(filename)
        Dim sName As String = System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetFileName(filename))
        If Not F.EndsWith("\") Then F += "\"
        Return F + sName + ".zip"
    End Function

    ''' <summary>
    ''' Works on a file name only, never a full path, since backslashes become hyphens too: slashes
    ''' turn into "-", double quotes into a single quote, and : &lt; &gt; | * ? are dropped. For
    ''' example "AC/DC: Back?" becomes "AC-DC Back".
    ''' </summary>
    Private Function RemoveInvalidCharFromFile(ByVal filename As String) As String
        Dim F As String = filename
        F = F.Replace("\", "-")
        F = F.Replace("/", "-")
        F = F.Replace("""", "'")
        F = F.Replace(":", "")
        F = F.Replace("<", "")
        F = F.Replace(">", "")
        F = F.Replace("|", "")
        F = F.Replace("*", "")
        F = F.Replace("?", "")
        Return F
    End Function

#End Region

#Region "Search Functions"

    ''' <summary>
    ''' Starts the search for the current action and blocks until it is done. The spec follows the
    ''' input each action reads: .cdg for audio-plus-graphics input and playback, .bin, .zip, .cda
    ''' for tracks on a disc, and every file for cleanup, rename and cue actions. The same Search
    ''' object is reused, with folder and recursion set again each time.
    ''' </summary>
    Private Sub ReceiveSearchResults()
        Select Case CurrentActionDesc

            Case defAction.AudioG_To_Bin : Search.FileSpec = "*.cdg"
            Case defAction.AudioG_To_Zip : Search.FileSpec = "*.cdg"
            Case defAction.Bin_To_AudioG : Search.FileSpec = "*.bin"
            Case defAction.Bin_To_Zip : Search.FileSpec = "*.bin"
            Case defAction.CDG_To_AudioG : Search.FileSpec = "*.cda"
            Case defAction.CDG_To_Bin : Search.FileSpec = "*.cda"
            Case defAction.CDG_To_Zip : Search.FileSpec = "*.cda"
            Case defAction.Cleanup_Filename : Search.FileSpec = "*.*"
            Case defAction.Cleanup_Filenames : Search.FileSpec = "*.*"
            Case defAction.Create_Cue_And_Text_Files : Search.FileSpec = "*.*"
            Case defAction.Play_AudioG : Search.FileSpec = "*.cdg"
            Case defAction.Rename_Files_From_Internet : Search.FileSpec = "*.*"

            Case defAction.Zip_To_AudioG : Search.FileSpec = "*.zip"
            Case defAction.Zip_To_Bin : Search.FileSpec = "*.zip"
        End Select
        Search.InitialFolder = _InitialFolder
        Search.RecurseFolders = TOptions.RecurseFolders
        ' The flag is raised before Search starts, so a completion reported during the call clears
        ' it and is not overwritten afterwards.
        IsSearching = True
        ' Negative file percentages act as phase codes for the handler: -1 action start, -2 search
        ' start, -3 search in progress, -4 search complete.
        ST(-2, 0, "Searching For Files...", GetElapsedString.Substring(3, 5), _CancelFlag)
        Search.Search()
        ' Spins until SearchProgress reports completion and clears IsSearching; ProcessAction
        ' reads Search.SearchResults only after this returns.
        While IsSearching
            'NOOP - Waits on IsSearching to change state in SearchProgress sub
        End While
    End Sub

#End Region

#Region "FileSearch Search"
    ''' <summary>
    ''' Shared between the search starters and SearchProgress: true from just before Search is
    ''' called until the completion report.
    ''' </summary>
    Private IsSearching As Boolean = False
    ''' <summary>
    ''' Empties and drops the current search object, builds a fresh one wired to SearchProgress,
    ''' then searches the given spec exactly as ReceiveSearchResults does; the new object replaces
    ''' the Search field that the callbacks read for their counts.
    ''' </summary>
    Private Sub NewSearchResults(ByVal fileSpec As String)
        Search.SearchResults.Clear()
        Search.SearchResults = Nothing
        Search = Nothing
        Search = New ZenviMex.AppBlocks.WindowsForms.FileSearch(AddressOf SearchProgress)
        Search.FileSpec = fileSpec
        Search.InitialFolder = _InitialFolder
        Search.RecurseFolders = TOptions.RecurseFolders
        IsSearching = True
        ST(-2, 0, "Searching For Files...", GetElapsedString.Substring(3, 5), _CancelFlag)
        Search.Search()
        While IsSearching
            'NOOP - Waits on IsSearching to change state in SearchProgress sub
        End While
    End Sub

    ''' <summary>
    ''' Called by the search object. On completion IsSearching is cleared before the final report so
    ''' the waiting loop can end; otherwise the folder being scanned and the running count go out
    ''' under code -3.
    ''' </summary>
    Private Sub SearchProgress(ByVal currentFolder As String, ByVal foundCount As Integer, ByVal isComplete As Boolean)
        If isComplete Then
            IsSearching = False
            ST(-4, foundCount, "Search Complete. Found " + foundCount.ToString + " File(s).", GetElapsedString, _CancelFlag)
        Else
            ST(-3, foundCount, currentFolder, GetElapsedString, _CancelFlag)
        End If
    End Sub
#End Region

#Region "Add List Items"

    ''' <summary>
    ''' Actions offered for a single existing .zip file; these texts are display labels and do not
    ''' all match GetActionText's titles.
    ''' </summary>
    Private Sub AddListItemsForZip(ByRef Listbox1 As System.Windows.Forms.ListBox)
        Listbox1.Items.Add("Play Audio+G")
        Listbox1.Items.Add("Convert Zip To Bin")
        Listbox1.Items.Add("Convert Zip To Audio+G")
        Listbox1.Items.Add("Cleanup the Filename")
        Listbox1.Items.Add("Check for an update to this software")
    End Sub

    ''' <summary>
    ''' Actions offered when the chosen folder is on an optical drive: the three disc rip paths and
    ''' the update check.
    ''' </summary>
    Private Sub AddListItemsForCDDrive(ByRef Listbox1 As System.Windows.Forms.ListBox)
        Listbox1.Items.Add("Convert CD+G To Bin")
        Listbox1.Items.Add("Convert CD+G To Audio+G")
        Listbox1.Items.Add("Convert CD+G To Zip")
        Listbox1.Items.Add("Check for an update to this software")
    End Sub

    ''' <summary>
    ''' Actions offered for an ordinary folder, covering every batch conversion plus rename,
    ''' cue/text and cleanup.
    ''' </summary>
    Private Sub AddListItemsForFolder(ByRef Listbox1 As System.Windows.Forms.ListBox)
        Listbox1.Items.Add("Convert Zip To Bin")
        Listbox1.Items.Add("Convert Audio+G To Bin")
        Listbox1.Items.Add("Convert Bin To Zip")
        Listbox1.Items.Add("Convert Audio+G To Zip")
        Listbox1.Items.Add("Convert Zip To Audio+G")
        Listbox1.Items.Add("Convert Bin To Audio+G")
        Listbox1.Items.Add("Rename Files from Internet")
        Listbox1.Items.Add("Create Cue/Text File")
        Listbox1.Items.Add("Cleanup the Filenames")
        Listbox1.Items.Add("Check for an update to this software")
    End Sub

    ''' <summary>
    ''' Asks WMI for the Win32_LogicalDisk whose key is the given device id, such as "D:", and
    ''' returns its driveType as text, which GetDriveTypeString can turn into a label.
    ''' </summary>
    Private Function GetDriveType(ByVal driveLetter As String) As String
        Dim disk As New System.Management.ManagementObject("Win32_Logicaldisk=""" + driveLetter + """")
        Return disk.Properties("driveType").Value.ToString
    End Function


#End Region

#Region "Register Extensions"

    ''' <summary>
    ''' Adds a context-menu command for folders under HKEY_CLASSES_ROOT\Folder\Shell. The command
    ''' starts MP3GToolz.exe from the running program's folder, taken from the first command-line
    ''' argument, with /Folder and the chosen folder. Any exception in the block is caught and
    ''' ignored, so the method gives no sign of failure, for example when write access to that root
    ''' is lacking.
    ''' </summary>
    Public Sub RegisterExtensions()
        Dim cmdLineArgs() As String = System.Environment.GetCommandLineArgs

        Dim File As New ZenviMex.AppBlocks.WindowsForms.File

        Dim rk As Microsoft.Win32.RegistryKey
        Dim rk1, rkKey, rkIcon As Microsoft.Win32.RegistryKey

        Try
            'HKEY_CLASSES_ROOT\Folder\Shell
            rk = Microsoft.Win32.Registry.ClassesRoot
            rk1 = rk.OpenSubKey("Folder\\Shell", True)
            ' CreateSubKey opens the key if it already exists, so running this again rewrites the
            ' same entry instead of adding another.
            rkKey = rk1.CreateSubKey("MP3+G Toolz .NET 4\\command")
            ' An empty value name sets the key's default value, which the shell runs as the
            ' command; %l stands for the selected folder's long path, and the quotes keep paths
            ' with spaces whole.
            rkKey.SetValue("", """" + File.GetPath(cmdLineArgs(0)) + "MP3GToolz.exe"" /Folder ""%l""")

            rk1.Close()
            rkKey.Close()
            rk.Close()
            rk1.Close()
            rkKey.Close()
            rkIcon.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the folder commands under Folder\shell in two independent Try blocks, so a failure
    ''' in the first never blocks the second. The first block clears older command names; the second
    ''' deletes the current command and then the play verb for zip files.
    ''' </summary>
    Public Sub UnregisterExtensions()
        Dim rk As Microsoft.Win32.RegistryKey

        Try
            rk = Microsoft.Win32.Registry.ClassesRoot

            ' An absent key is passed over, so each old entry is removed whatever else is missing.
            rk.DeleteSubKeyTree("Folder\\shell\\Bin2Mp3G", False)
            rk.DeleteSubKeyTree("Folder\\shell\\Bin2Zip", False)
            rk.DeleteSubKeyTree("Folder\\shell\\CreateCue", False)
            rk.DeleteSubKeyTree("Folder\\shell\\Mp3G2Bin", False)
            rk.DeleteSubKeyTree("Folder\\shell\\Mp3G2Zip", False)
            rk.DeleteSubKeyTree("Folder\\shell\\Mp3GUnzipFolder", False)
            rk.DeleteSubKeyTree("Folder\\shell\\Zip2Bin", False)
            rk.DeleteSubKeyTree("Folder\\shell\\ZipRename", False)
            rk.DeleteSubKeyTree("Folder\\shell\MP3+G Toolz .NET", False)

            rk.Close()

        Catch ex As Exception

        End Try

        Try
            rk = Microsoft.Win32.Registry.ClassesRoot
            ' Without the flag, DeleteSubKeyTree throws when this key is absent, and the Catch
            ' then skips the zip clean-up below in the same block.
            rk.DeleteSubKeyTree("Folder\\shell\\MP3+G Toolz .NET 4")
            rk.Close()
            rk.Close()

            rk = Microsoft.Win32.Registry.ClassesRoot
            Dim rk1 As Microsoft.Win32.RegistryKey
            ' The default value of the .zip key names the class that zip files use; the play verb
            ' is removed from that class's shell key. An empty default value skips the delete.
            rk1 = rk.OpenSubKey(".zip")
            Dim val As String = CType(rk1.GetValue("", ""), String)
            If val <> "" Then
                rk.DeleteSubKeyTree(val + "\\shell\\play")
            End If
            rk.Close()
            rk1.Close()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Action Utilities"

    ''' <summary>
    ''' Step counters for the current file: TotalFileActions is the number of workers run per file
    ''' and CurrentFileAction the one now active. Each callback sets them for its action before
    ''' scaling the worker's percentage.
    ''' </summary>
    Private CurrentFileAction As Integer = 1
    Private TotalFileActions As Integer = 1
    ''' <summary>
    ''' Overall percentage from the latest callback; the Searching Internet reports in the bin loops
    ''' resend this value as the overall figure while the lookup runs.
    ''' </summary>
    Private TotalPercent As Integer = 0
    Private CurrentPercent As Integer = 0

    ''' <summary>
    ''' Progress from the bin writer. For AudioG_To_Bin it is the only step, so the worker's
    ''' percentage passes through; for Zip_To_Bin unzipping came first, so the figure is placed in
    ''' the upper half. Either way the file figure, the item number and the result count go to
    ''' Percentage.PercentDone for the overall figure.
    ''' </summary>
    Private Sub AudioToBinCallback(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
        Dim FullPercent As Integer = filePercent
        If CurrentActionDesc = defAction.AudioG_To_Bin Then
            CurrentFileAction = 1
            TotalFileActions = 1
        ElseIf CurrentActionDesc = defAction.Zip_To_Bin Then
            'Second file operation
            CurrentFileAction = 2
            TotalFileActions = 2
            ' (100 + p) / 2 maps 0..100 onto 50..100: p = 45 gives 72.5, which CInt rounds to the
            ' even 72.
            FullPercent = CInt((100 + filePercent) / TotalFileActions)
        End If
        TotalPercent = Percentage.PercentDone(FullPercent, 100, _CurrentPart, Search.SearchResults.Count)
        ST(FullPercent, TotalPercent, "Converting: " + _CurrentObject, GetElapsedString, _CancelFlag)
        ' _CancelFlag is handed to ST by reference, so the status handler can request
        ' cancellation. This line then hands that flag to the worker, so a cancel stops the
        ' conversion as well as the per-file loops in ProcessAction.
        cancelFlag = _CancelFlag
    End Sub

    ''' <summary>
    ''' Progress from the unzip worker. Zip_To_AudioG unzips only, so the figure passes through; for
    ''' Zip_To_Bin unzipping is the first half, so p / 2 maps 100 to 50, exactly where
    ''' AudioToBinCallback starts at p = 0.
    ''' </summary>
    Private Sub UnzipCallback(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
        Dim FullPercent As Integer = filePercent
        If CurrentActionDesc = defAction.Zip_To_AudioG Then
            '1 of 1 file operations
            CurrentFileAction = 1
            TotalFileActions = 1
        ElseIf CurrentActionDesc = defAction.Zip_To_Bin Then
            CurrentFileAction = 2
            TotalFileActions = 2
            FullPercent = CInt(filePercent / 2)
        End If
        TotalPercent = Percentage.PercentDone(FullPercent, 100, _CurrentPart, Search.SearchResults.Count)
        ST(FullPercent, TotalPercent, "Unzipping: " + _CurrentObject, GetElapsedString, _CancelFlag)
        cancelFlag = _CancelFlag
    End Sub

    ''' <summary>
    ''' Progress from the bin-to-wav worker, the first step of a bin conversion. Dividing by the
    ''' step count gives it the first share: with Bin_To_AudioG p = 60 reports 30, and with
    ''' Bin_To_Zip p = 100 reports 33 (33.3 rounded).
    ''' </summary>
    Private Sub BinToWavCallback(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
        Dim FullPercent As Integer = filePercent
        If CurrentActionDesc = defAction.Bin_To_AudioG Then
            '1 of 2 file operations
            CurrentFileAction = 1
            TotalFileActions = 2
            FullPercent = CInt(filePercent / TotalFileActions)
        ElseIf CurrentActionDesc = defAction.Bin_To_Zip Then
            '1 of 3 file operations
            CurrentFileAction = 1
            TotalFileActions = 3
            FullPercent = CInt(filePercent / TotalFileActions)
        ElseIf CurrentActionDesc = defAction.CDG_To_Zip Then
            '2 of 4 file operations
            '(1-Create CDG, 2-Create Bin, 3-Create Audio+G Wav, 4-Encode To Audio+G)
            CurrentFileAction = 2
            TotalFileActions = 4
            FullPercent = CInt((300 * filePercent) / TotalFileActions)
        End If
        TotalPercent = Percentage.PercentDone(FullPercent, 100, _CurrentPart, Search.SearchResults.Count)
        ST(FullPercent, TotalPercent, "Converting: " + _CurrentObject, GetElapsedString, _CancelFlag)
        cancelFlag = _CancelFlag
    End Sub

    ''' <summary>
    ''' Progress from the encoder, the second step. Bin_To_AudioG puts it in the upper half, 50 + p
    ''' / 2, so p = 50 reports 75. Bin_To_Zip uses (100 + p) / 3, running from 33 to 67 (66.7
    ''' rounded), which is where the zip step starts.
    ''' </summary>
    Private Sub WavToAudioCallback(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
        Dim FullPercent As Integer = filePercent
        If CurrentActionDesc = defAction.Bin_To_AudioG Then
            '2 of 2 file operations
            CurrentFileAction = 2
            TotalFileActions = 2
            FullPercent = CInt(50 + (filePercent / TotalFileActions))
        ElseIf CurrentActionDesc = defAction.Bin_To_Zip Then
            CurrentFileAction = 2
            TotalFileActions = 3
            FullPercent = CInt((100 + filePercent) / TotalFileActions)
        ElseIf CurrentActionDesc = defAction.CDG_To_Zip Then
            CurrentFileAction = 3
            TotalFileActions = 4
            FullPercent = CInt((200 + filePercent) / TotalFileActions)
        End If
        TotalPercent = Percentage.PercentDone(FullPercent, 100, _CurrentPart, Search.SearchResults.Count)
        ST(FullPercent, TotalPercent, "Encoding: " + _CurrentObject, GetElapsedString, _CancelFlag)
        cancelFlag = _CancelFlag
    End Sub

    ''' <summary>
    ''' Progress from the zip writer. For AudioG_To_Zip the figure is (100 + p) / 2, so zipping
    ''' reports from 50 to 100. For Bin_To_Zip it is the last of three steps, (200 + p) / 3, running
    ''' from 67 to 100.
    ''' </summary>
    Private Sub ZipCallback(ByVal filePercent As Integer, ByRef cancelFlag As Boolean)
        Dim FullPercent As Integer = filePercent
        If CurrentActionDesc = defAction.AudioG_To_Zip Then
            CurrentFileAction = 2
            TotalFileActions = 2
            FullPercent = CInt((100 + filePercent) / TotalFileActions)
        ElseIf CurrentActionDesc = defAction.Bin_To_Zip Then
            CurrentFileAction = 3
            TotalFileActions = 3
            FullPercent = CInt((200 + filePercent) / TotalFileActions)
        End If
        TotalPercent = Percentage.PercentDone(FullPercent, 100, _CurrentPart, Search.SearchResults.Count)
        ST(FullPercent, TotalPercent, "Zipping: " + _CurrentObject, GetElapsedString, _CancelFlag)
        cancelFlag = _CancelFlag
    End Sub

    ''' <summary>
    ''' Progress from the disc ripper, which also reports a speed string. CDG_To_Bin passes the
    ''' figure through; CDG_To_AudioG and CDG_To_Zip divide by their step counts, so p = 90 gives 30
    ''' and 22 (22.5 rounded to even). The speed is appended to the elapsed-time field of the
    ''' report.
    ''' </summary>
    Private Sub CDGCallback(ByVal filePercent As Integer, ByRef cancelFlag As Boolean, ByVal speed As String)
        Dim FullPercent As Integer = filePercent
        If CurrentActionDesc = defAction.CDG_To_Bin Then
            CurrentFileAction = 1
            TotalFileActions = 1
            FullPercent = filePercent
        ElseIf CurrentActionDesc = defAction.CDG_To_AudioG Then
            CurrentFileAction = 1
            TotalFileActions = 3
            FullPercent = CInt(filePercent / TotalFileActions)
        ElseIf CurrentActionDesc = defAction.CDG_To_Zip Then
            CurrentFileAction = 1
            TotalFileActions = 4
            FullPercent = CInt(filePercent / TotalFileActions)
        End If
        TotalPercent = Percentage.PercentDone(FullPercent, 100, _CurrentPart, Search.SearchResults.Count)
        ST(FullPercent, TotalPercent, "Ripping: " + _CurrentObject, GetElapsedString() + "   Speed: " + speed, _CancelFlag)
        cancelFlag = _CancelFlag
    End Sub

#Region "Action Routines"

    ''' <summary>
    ''' Rips one disc track into a bin. Output folder and disc number come from the loaded options,
    ''' the same folder the chained actions search afterwards. The form handle is passed as a 32-bit
    ''' integer.
    ''' </summary>
    Private Sub CDGToBin(ByVal cdgfilename As String)
        'Create CDG file
        Dim WO As New CDGRip(AddressOf CDGCallback)
        WO.OutputFolder = TOptions.LastOutputFolder
        WO.DiscNumber = TOptions.LastDiscNumber
        WO.CDGToBin(cdgfilename, _FormHandle.ToInt32)
        WO = Nothing
    End Sub

    ''' <summary>
    ''' Builds a bin from a graphics file, its audio partner found by extension order, and a .bin
    ''' name beside them. If no audio partner exists the worker receives Nothing as its audio name.
    ''' </summary>
    Private Sub AudioToBin(ByVal cdgFilename As String)
        Dim WO As New AudioToBin(AddressOf AudioToBinCallback)
        WO.GraphicsFilename = cdgFilename
        WO.AudioFilename = GetAudioFilenameForCDG(cdgFilename)
        WO.BinFilename = GetBinFilenameForCDG(cdgFilename)
        WO.DeleteOldFiles = TOptions.DeleteOldFiles
        WO.DoAction(_FormHandle)
        WO = Nothing
    End Sub

    ''' <summary>
    ''' Unzips, then builds the bin only when the worker reports both a graphics and an audio name.
    ''' In Visual Basic a Nothing string compares equal to "", so a missing name also skips the bin
    ''' step. AudioToBin then finds the audio again from the graphics name instead of using the
    ''' worker's audio name.
    ''' </summary>
    Private Sub ZipToBin(ByVal zipFilename As String)
        Dim WO As New ZipToAudio(AddressOf UnzipCallback)
        WO.ZipFilename = zipFilename
        WO.DeleteOldFiles = TOptions.DeleteOldFiles
        WO.DoAction()

        If WO.GraphicsFilename <> "" And WO.AudioFilename <> "" Then
            Me.AudioToBin(WO.GraphicsFilename)
        End If
        WO = Nothing
    End Sub

    ''' <summary>
    ''' Unzips only; the extracted files are the result, and UnzipCallback reports the unzip as the
    ''' whole job.
    ''' </summary>
    Private Sub ZipToAudio(ByVal zipFilename As String)
        Dim WO As New ZipToAudio(AddressOf UnzipCallback)
        WO.ZipFilename = zipFilename
        WO.DeleteOldFiles = TOptions.DeleteOldFiles
        WO.DoAction()
        WO = Nothing
    End Sub

    ''' <summary>
    ''' Makes a wav from the bin, then encodes it with bitrate and encoder type from options. The
    ''' cancel flag is checked before starting and again after the wav is written: a cancel raised
    ''' during the wav step deletes the intermediate wav and skips encoding.
    ''' </summary>
    Private Sub BinToAudio(ByVal binFilename As String)
        Dim BW As New BinToWav(AddressOf BinToWavCallback)
        Dim WO As New WavToAudioG(AddressOf WavToAudioCallback)
        BW.BinFilename = binFilename
        BW.DeleteOldFiles = TOptions.DeleteOldFiles

        If Not _CancelFlag Then
            'Create the Wav File
            BW.DoAction()
            'Encode the Wav to an Audio+G file
            WO.Bitrate = CShort(TOptions.AudioBitrate)
            ' The stored encoder option is an integer cast to the encoder's enum, so its values
            ' must match that enum's members.
            WO.Encoder = CType(TOptions.AudioEncoder, WavToAudioG.EncodeType)
            WO.WavFilename = BW.AudioFilename

            If _CancelFlag Then
                Try
                    ' Attributes are reset first because File.Delete refuses a read-only file; any
                    ' failure to delete is ignored and the wav stays.
                    System.IO.File.SetAttributes(WO.WavFilename, IO.FileAttributes.Normal)
                    System.IO.File.Delete(WO.WavFilename)
                Catch ex As Exception
                    'Delete failed
                End Try
            Else
                WO.DoAction(_FormHandle)
                BW = Nothing
                WO = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same wav and encode steps as BinToAudio, followed by a zip holding the graphics file from
    ''' the bin step and the encoded audio. The zip takes the graphics file's base name and folder;
    ''' compression level and deletion of old files come from options.
    ''' </summary>
    Private Sub BinToZip(ByVal binFilename As String)
        Dim BW As New BinToWav(AddressOf BinToWavCallback)
        Dim WO As New WavToAudioG(AddressOf WavToAudioCallback)
        Dim ZO As New AudioToZip(AddressOf ZipCallback)
        BW.BinFilename = binFilename
        BW.DeleteOldFiles = TOptions.DeleteOldFiles

        If Not _CancelFlag Then
            'Create the Wav File
            BW.DoAction()
            'Encode the Wav to an Audio+G file
            WO.Bitrate = CShort(TOptions.AudioBitrate)
            WO.Encoder = CType(TOptions.AudioEncoder, WavToAudioG.EncodeType)
            WO.WavFilename = BW.AudioFilename

            If _CancelFlag Then
                Try
                    System.IO.File.SetAttributes(WO.WavFilename, IO.FileAttributes.Normal)
                    System.IO.File.Delete(WO.WavFilename)
                Catch ex As Exception
                    'Delete failed
                End Try
            Else
                WO.DoAction(_FormHandle)
                'Zip the file
                ZO.ZipFilename = GetZipFilenameForCDG(BW.GraphicsFilename)
                ZO.GraphicsFilename = BW.GraphicsFilename
                ZO.AudioFilename = WO.AudioFilename
                ZO.CompressionFactor = TOptions.ZipCompressionLevel
                ZO.DeleteOldFiles = TOptions.DeleteOldFiles
                ZO.DoAction()
                BW = Nothing
                WO = Nothing
                ZO = Nothing
            End If


        End If
    End Sub

    ''' <summary>
    ''' Zips a graphics file with its audio partner found by extension order, naming the zip after
    ''' the graphics file in the same folder.
    ''' </summary>
    Private Sub AudioGToZip(ByVal cdgFilename As String)
        Dim ZO As New AudioToZip(AddressOf ZipCallback)
        ZO.ZipFilename = GetZipFilenameForCDG(cdgFilename)
        ZO.GraphicsFilename = cdgFilename
        ZO.AudioFilename = GetAudioFilenameForCDG(cdgFilename)
        ZO.CompressionFactor = TOptions.ZipCompressionLevel
        ZO.DeleteOldFiles = TOptions.DeleteOldFiles
        ZO.DoAction()
        ZO = Nothing
    End Sub

    ''' <summary>
    ''' When the RenameBins option is on, looks up a file's base name through the web rename service
    ''' and renames it using the naming format from options. Only the first row of the first table
    ''' is used, and Artist, Title, DiscNo and TrackNo must all be non-null. Returns the new full
    ''' path, or the input path when nothing was renamed.
    ''' </summary>
    Private Function RenameFileFromInternet(ByVal binFilename As String, ByVal fileExtension As String) As String
        Dim ds As DataSet
        Dim NamingFormat As String, Filename As String, F As String
        Dim Dir As String, TrackNo As String
        Dim WR As New WebRename
        NamingFormat = TOptions.NamingFormat
        TrackNo = ""
        Filename = ""
        Dir = System.IO.Path.GetDirectoryName(binFilename)
        F = System.IO.Path.GetFileNameWithoutExtension(binFilename)
        If Not Dir.EndsWith("\") Then Dir += "\"

        If TOptions.RenameBins Then
            ds = WR.Rename(F)

            If Not ds Is Nothing Then
                If Not ds.Tables(0).Rows(0).Item("Artist") Is DBNull.Value Then
                    If Not ds.Tables(0).Rows(0).Item("Title") Is DBNull.Value Then
                        If Not ds.Tables(0).Rows(0).Item("DiscNo") Is DBNull.Value Then
                            If Not ds.Tables(0).Rows(0).Item("TrackNo") Is DBNull.Value Then
                                ' Placeholders are replaced in a fixed order: DISC, TRACK, ARTIST,
                                ' TITLE. With format "DISC-TRACK - ARTIST - TITLE", disc "AB123",
                                ' track "7", artist "X" and title "Y", the name becomes "AB123-07
                                ' - X - Y" plus the given extension.
                                NamingFormat = NamingFormat.Replace("DISC", CStr(ds.Tables(0).Rows(0).Item("DiscNo")))

                                '- New rename format code
                                TrackNo = CStr(ds.Tables(0).Rows(0).Item("TrackNo"))
                                ' Only one-digit track numbers get a leading zero, so 7 becomes 07
                                ' while 12 stays 12.
                                If TrackNo.Length = 1 Then TrackNo = "0" + CStr(ds.Tables(0).Rows(0).Item("TrackNo"))
                                NamingFormat = NamingFormat.Replace("TRACK", TrackNo)
                                NamingFormat = NamingFormat.Replace("ARTIST", CStr(ds.Tables(0).Rows(0).Item("Artist")))
                                NamingFormat = NamingFormat.Replace("TITLE", CStr(ds.Tables(0).Rows(0).Item("Title")))

                                'Remove invalid characters
                                Filename = Dir + RemoveInvalidCharFromFile(NamingFormat) + fileExtension

                                'Rename the file
                                If binFilename.ToLower(Globalization.CultureInfo.CurrentCulture) <> Filename.ToLower(Globalization.CultureInfo.CurrentCulture) Then
                                    ' The comparison above ignores case, so a result that differs
                                    ' only in letter case is not moved and the input path is
                                    ' returned. File.Move throws when the target already exists,
                                    ' and that exception leaves this method.
                                    System.IO.File.Move(binFilename, Filename)
                                Else
                                    Filename = "" 'No rename happened again
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        'Try to squash all open handles by the webservice
        Try
            ' When RenameBins is off ds was never set, so Clear throws; the empty Catch absorbs
            ' that, and Finally drops the reference in every case.
            ds.Clear()
            ds.Dispose()
        Catch ex As Exception
        Finally
            ds = Nothing
        End Try

        ' Callers detect a rename by comparing the returned path with the one they passed.
        If Filename = "" Then Return binFilename Else Return Filename

    End Function

    ''' <summary>
    ''' Renames any file type online by passing its own extension through, so the new name keeps it,
    ''' and returns the new path or the original.
    ''' </summary>
    Private Function RenameFile(ByVal filename As String) As String
        Dim Dir, F, NewFilename, Extension As String
        Dir = System.IO.Path.GetDirectoryName(filename)
        F = System.IO.Path.GetFileNameWithoutExtension(filename)
        Extension = System.IO.Path.GetExtension(filename)
        NewFilename = ""
        If Not Dir.EndsWith("\") Then Dir += "\"

        NewFilename = Me.RenameFileFromInternet(filename, Extension)
        If NewFilename <> filename Then
            Return NewFilename
        Else
            Return filename
        End If
    End Function

    ''' <summary>
    ''' Tidies a file name locally: underscores become spaces, the whole name including its
    ''' extension goes to proper case, the first word is taken as the artist and upper-cased, and
    ''' the rest is the title. "some_artist_my_song.MP3" becomes "Some Artist My Song.Mp3", then
    ''' "SOME Artist My Song.Mp3", and finally "SOME Artist My Song.mp3". The file is moved to the
    ''' new name and the new full path returned.
    ''' </summary>
    Private Function CleanUpFilename(ByVal filename As String) As String
        Dim Dir, F As String

        Dir = System.IO.Path.GetDirectoryName(filename)
        If Not Dir.EndsWith("\") Then Dir += "\"

        F = StrConv(System.IO.Path.GetFileName(filename).Replace("_", " "), VbStrConv.ProperCase)

        Dim sArtist As String, sTitle As String
        ' With no space the name stays one piece: sTitle briefly holds the extension, and F is
        ' changed only by the extension step below.
        If F.IndexOf(" ") = -1 Then
            sTitle = System.IO.Path.GetExtension(F)
            sArtist = F.Replace(sTitle, "")
        Else
            Try
                sArtist = F.Substring(0, F.IndexOf(" ")).Trim.ToUpper(Globalization.CultureInfo.CurrentCulture)
                sTitle = F.Substring(F.IndexOf(" ") + 1).Trim
            Catch ex As Exception
                Return Nothing
            End Try
        End If

        ' A title starting "Mc" keeps the prefix and proper-cases what follows, skipping the space
        ' and the two prefix letters, so "Mcdonald Song" becomes "McDonald Song".
        If sTitle.StartsWith("Mc") Then sTitle = "Mc" + StrConv(F.Substring(F.IndexOf(" ") + 3).Trim, VbStrConv.ProperCase)

        ' After the rejoin, the next step lower-cases the last four characters, a dot and a
        ' three-letter extension, so ".Mp3" becomes ".mp3"; a name shorter than four characters
        ' makes that Substring throw.
        If F.IndexOf(" ") <> -1 Then F = sArtist + " " + sTitle

        '- Apply lower case to Extension
        F = F.Substring(0, F.Length - 4) + F.Substring(F.Length - 4).ToLower(Globalization.CultureInfo.CurrentCulture)
        'Rename twice because a first pass is needed to strip the string clear
        System.IO.File.Move(filename, Dir + F + ".temp")
        System.IO.File.Move(Dir + F + ".temp", Dir + F)

        ' The returned path differs from the input whenever the name changed at all, even only in
        ' case, and ProcessAction's ordinal comparison then reports it as renamed.
        Return Dir + F
    End Function

    ''' <summary>
    ''' Runs a whole job: resets per-run state, reloads options so saved changes take effect,
    ''' reports the action title, searches for the action's file spec and then works through the
    ''' results. For every action but the update check the search runs before the Select, so
    ''' Search.SearchResults is current when a case reads it. Chained actions call this method
    ''' again, and each inner call resets the start time and cancel flag.
    ''' </summary>
    Public Sub ProcessAction(ByVal action As defAction, ByVal folder As String)
        Dim F As String = folder, I As Integer
        CurrentActionDesc = action
        _InitialFolder = folder
        _StartTime = Now
        _CancelFlag = False
        TOptions.LoadOptions()
        ' The update check needs no files, so it skips the title report and the search.
        If action <> defAction.Check_For_Internet_Update Then
            ST(-1, 0, GetActionText(action), GetElapsedString, _CancelFlag)
            Me.ReceiveSearchResults()
        End If

        Select Case action
            Case defAction.AudioG_To_Bin
                TotalFileActions = 1 'Create Bin
                CurrentFileAction = 1
                ' Each item sets _CurrentObject and _CurrentPart before the cancel check so
                ' callbacks report the right file and position; a cancel stops the loop before the
                ' next file, while the file in progress is stopped by its worker through the
                ' callback.
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    Me.AudioToBin(Search.SearchResults.Item(I).FullName)
                Next

                ' Cue and text files are written once per folder: F remembers the last folder
                ' seen, so results grouped by folder give one write each, while a folder that
                ' reappears after another is written again.
                If TOptions.AutoCreateCueText Then
                    F = ""
                    TOptions.LoadOptions()
                    For I = 0 To Search.SearchResults.Count - 1
                        If _CancelFlag Then Exit For
                        If F <> Search.SearchResults.Item(I).DirectoryName Then
                            F = Search.SearchResults.Item(I).DirectoryName
                            ST(50, 100, "Writing Cue File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteCueFile(F)

                            ST(100, 100, "Writing Text File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteTxtFile(F, "*.bin")
                        End If
                    Next
                End If


            Case defAction.AudioG_To_Zip
                TotalFileActions = 1
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    F = Search.SearchResults.Item(I).FullName
                    Me.AudioGToZip(F)
                Next

                If TOptions.AutoCreateCueText Then
                    F = ""
                    TOptions.LoadOptions()
                    For I = 0 To Search.SearchResults.Count - 1
                        If _CancelFlag Then Exit For
                        If F <> Search.SearchResults.Item(I).DirectoryName Then
                            F = Search.SearchResults.Item(I).DirectoryName
                            ST(100, 100, "Writing Text File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteTxtFile(F, "*.zip")
                        End If
                    Next
                End If

            Case defAction.Bin_To_AudioG
                '1 of 2 file operations
                TotalFileActions = 2 'Create Wav, Encode or Audio
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    ' Online is read once when the object is made; when offline or with RenameBins
                    ' off the bin is converted under its current name.
                    If Online Then
                        If TOptions.RenameBins Then
                            ST(0, TotalPercent, "Searching Internet For: " + Search.SearchResults.Item(I).Name, GetElapsedString, _CancelFlag)
                            F = RenameFileFromInternet(Search.SearchResults.Item(I).FullName, ".bin")
                        Else
                            F = Search.SearchResults.Item(I).FullName
                        End If
                    Else
                        F = Search.SearchResults.Item(I).FullName
                    End If

                    ' After a rename the new file name replaces the display name so later progress
                    ' reports show it.
                    If _CurrentObject <> System.IO.Path.GetFileName(F) Then
                        _CurrentObject = System.IO.Path.GetFileName(F)
                    End If
                    Me.BinToAudio(F)
                Next

                ' The folders come from the original search results; a rename changes only file
                ' names, so they still point at the right places.
                If TOptions.AutoCreateCueText Then
                    F = ""
                    For I = 0 To Search.SearchResults.Count - 1
                        If _CancelFlag Then Exit For
                        If F <> Search.SearchResults.Item(I).DirectoryName Then
                            F = Search.SearchResults.Item(I).DirectoryName
                            ST(100, 100, "Writing Text File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteTxtFile(F, "*.cdg")
                        End If
                    Next
                End If


            Case defAction.Bin_To_Zip
                '1 of 3 file operations
                TotalFileActions = 3 'Create Wav, Encode or Audio, Create Zip
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    If Online Then
                        If TOptions.RenameBins Then
                            ST(0, TotalPercent, "Searching Internet For: " + Search.SearchResults.Item(I).Name, GetElapsedString, _CancelFlag)
                            F = RenameFileFromInternet(Search.SearchResults.Item(I).FullName, ".bin")
                        Else
                            F = Search.SearchResults.Item(I).FullName
                        End If
                    Else
                        F = Search.SearchResults.Item(I).FullName
                    End If


                    If _CurrentObject <> System.IO.Path.GetFileName(F) Then
                        _CurrentObject = System.IO.Path.GetFileName(F)
                    End If
                    Me.BinToZip(F)
                Next

                If TOptions.AutoCreateCueText Then
                    F = ""
                    For I = 0 To Search.SearchResults.Count - 1
                        If _CancelFlag Then Exit For
                        If F <> Search.SearchResults.Item(I).DirectoryName Then
                            F = Search.SearchResults.Item(I).DirectoryName
                            ST(100, 100, "Writing Text File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteTxtFile(F, "*.zip")
                        End If
                    Next
                End If

            Case defAction.CDG_To_AudioG
                TotalFileActions = 1 'Create Bin
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    Me.CDGToBin(Search.SearchResults.Item(I).FullName)
                Next

                ' The nested call resets _StartTime and _CancelFlag, so it is made only when the rip
                ' was not cancelled. It also changes the file spec to "*.bin" and searches
                ' LastOutputFolder again, so its results replace the ones from the rip loop.
                If Not _CancelFlag Then ProcessAction(defAction.Bin_To_AudioG, TOptions.LastOutputFolder)

            Case defAction.CDG_To_Bin
                TotalFileActions = 1 'Create Bin
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    Me.CDGToBin(Search.SearchResults.Item(I).FullName)
                Next

                ' Both follow-up actions run in sequence against the rip output folder. Each one
                ' is a full ProcessAction with its own search. The bins are renamed first, so the
                ' cue and text files list them by their new names.
                If Not _CancelFlag Then ProcessAction(defAction.Rename_Files_From_Internet, TOptions.LastOutputFolder)
                If Not _CancelFlag Then ProcessAction(defAction.Create_Cue_And_Text_Files, TOptions.LastOutputFolder)

            Case defAction.CDG_To_Zip
                TotalFileActions = 1 'Create Bin
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    Me.CDGToBin(Search.SearchResults.Item(I).FullName)
                Next

                ' Same chaining as the CD+G to audio case: the inner Bin_To_Zip searches
                ' LastOutputFolder for "*.bin", so every bin found there is zipped, not only those
                ' just ripped.
                If Not _CancelFlag Then ProcessAction(defAction.Bin_To_Zip, TOptions.LastOutputFolder)

            Case defAction.Cleanup_Filename
                '1 of 1 file operations
                TotalFileActions = 1
                CurrentFileAction = 1
                ' The file spec is "*.*", so every file found is renamed. This loop has no cancel
                ' check and does not set _CurrentPart; both status values come from PercentDone(I
                ' + 1, count).
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    ST(Percentage.PercentDone(I + 1, Search.SearchResults.Count), Percentage.PercentDone(I + 1, Search.SearchResults.Count), "Searching Internet For: " + Search.SearchResults.Item(I).Name, GetElapsedString, _CancelFlag)
                    F = CleanUpFilename(Search.SearchResults.Item(I).FullName)
                    If F <> Search.SearchResults.Item(I).FullName Then
                        ST(Percentage.PercentDone(I + 1, Search.SearchResults.Count), Percentage.PercentDone(I + 1, Search.SearchResults.Count), "Renamed To: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                    End If
                Next


            Case defAction.Cleanup_Filenames
                '1 of 1 file operations
                TotalFileActions = 1
                CurrentFileAction = 1
                ' Runs exactly the same loop as Cleanup_Filename.
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    ST(Percentage.PercentDone(I + 1, Search.SearchResults.Count), Percentage.PercentDone(I + 1, Search.SearchResults.Count), "Searching Internet For: " + Search.SearchResults.Item(I).Name, GetElapsedString, _CancelFlag)
                    F = CleanUpFilename(Search.SearchResults.Item(I).FullName)
                    If F <> Search.SearchResults.Item(I).FullName Then
                        ST(Percentage.PercentDone(I + 1, Search.SearchResults.Count), Percentage.PercentDone(I + 1, Search.SearchResults.Count), "Renamed To: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                    End If
                Next

            ' Writes a cue file and a bin text listing once per folder that holds a search result;
            ' with the "*.*" spec any file counts, so every folder with files gets both.
            Case defAction.Create_Cue_And_Text_Files
                '1 of 1 file operations
                TotalFileActions = 1
                CurrentFileAction = 1
                F = ""
                For I = 0 To Search.SearchResults.Count - 1
                    If _CancelFlag Then Exit For
                    If F <> Search.SearchResults.Item(I).DirectoryName Then
                        F = Search.SearchResults.Item(I).DirectoryName
                        ST(50, 100, "Writing Cue File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                        CueTextFiles.WriteCueFile(F)

                        ST(100, 100, "Writing Text File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                        CueTextFiles.WriteTxtFile(F, "*.bin")
                    End If
                Next

            ' Only the .cdg search and the step counters run for this action; nothing further
            ' happens in this method.
            Case defAction.Play_AudioG
                TotalFileActions = 1
                CurrentFileAction = 1

            Case defAction.Check_For_Internet_Update
                ' The folder argument goes to Process.Start, which opens it with whatever the
                ' system associates with it.
                System.Diagnostics.Process.Start(_InitialFolder)

            Case defAction.Rename_Files_From_Internet
                TotalFileActions = 1
                CurrentFileAction = 1
                ' Uses RenameFile so every file keeps its own extension; renaming still happens
                ' only when RenameBins is on. Unlike the bin loops this one does not test Online,
                ' and it checks the cancel flag both before and after each rename.
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1
                    If _CancelFlag Then Exit For
                    ST(Percentage.PercentDone(I + 1, Search.SearchResults.Count), Percentage.PercentDone(I + 1, Search.SearchResults.Count), "Searching Internet For: " + Search.SearchResults.Item(I).Name, GetElapsedString, _CancelFlag)
                    F = Me.RenameFile(Search.SearchResults.Item(I).FullName)
                    If F <> Search.SearchResults.Item(I).FullName Then
                        ST(Percentage.PercentDone(I + 1, Search.SearchResults.Count), Percentage.PercentDone(I + 1, Search.SearchResults.Count), "Renamed To: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                    End If
                    If _CancelFlag Then Exit For
                Next

            Case defAction.Zip_To_AudioG
                TotalFileActions = 1
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    Me.ZipToAudio(Search.SearchResults.Item(I).FullName)
                Next

                If TOptions.AutoCreateCueText Then
                    F = ""
                    For I = 0 To Search.SearchResults.Count - 1
                        If _CancelFlag Then Exit For
                        If F <> Search.SearchResults.Item(I).DirectoryName Then
                            F = Search.SearchResults.Item(I).DirectoryName
                            ST(100, 100, "Writing Text File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteTxtFile(F, "*.cdg")
                        End If
                    Next
                End If


            ' Two workers per file, unzip then bin, which is the split UnzipCallback and
            ' AudioToBinCallback assume.
            Case defAction.Zip_To_Bin
                '1 of 2 file operations
                TotalFileActions = 2
                CurrentFileAction = 1
                For I = 0 To Search.SearchResults.Count - 1
                    _CurrentObject = Search.SearchResults.Item(I).Name.ToString
                    _CurrentPart = I + 1 'Display Human Friendly Numbering (ie 1-5, not 0-4)
                    If _CancelFlag Then Exit For 'Jump out of this junk
                    Me.ZipToBin(Search.SearchResults.Item(I).FullName)
                Next

                If TOptions.AutoCreateCueText Then
                    F = ""
                    For I = 0 To Search.SearchResults.Count - 1
                        If _CancelFlag Then Exit For
                        If F <> Search.SearchResults.Item(I).DirectoryName Then
                            F = Search.SearchResults.Item(I).DirectoryName
                            ST(50, 100, "Writing Cue File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteCueFile(F)

                            ST(100, 100, "Writing Text File For: " + System.IO.Path.GetFileName(F), GetElapsedString, _CancelFlag)
                            CueTextFiles.WriteTxtFile(F, "*.bin")
                        End If
                    Next
                End If

        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Appends the actions that suit a path to the list box without clearing it first. An existing
    ''' .zip file gets the zip actions; a .bin file gets nothing; an existing folder gets the disc
    ''' actions on an optical drive and the folder actions otherwise. The extension checks are
    ''' case-sensitive, so "SONG.ZIP" matches neither.
    ''' </summary>
    Public Sub AddListItems(ByVal folder As String, ByRef ListBox1 As System.Windows.Forms.ListBox)
        If folder.EndsWith(".zip") Then
            'If it's a zip file
            If System.IO.File.Exists(folder) Then AddListItemsForZip(ListBox1)
        End If

        If folder.EndsWith(".bin") Then
            'If it's a bin file
            If System.IO.File.Exists(folder) Then
            End If
        End If

        If System.IO.Directory.Exists(folder) Then
            If ZenviMex.IxneVo.Utils.GetLocalDriveType(folder) = ZenviMex.IxneVo.Utils.DriveType.CDROMDrive Then
                AddListItemsForCDDrive(ListBox1)
            Else
                AddListItemsForFolder(ListBox1)
            End If
        End If
    End Sub

#End Region

#Region "WindowsForms Properties"
    ''' <summary>
    ''' Reset at the start of each ProcessAction and passed by reference to every ST call, so the
    ''' status handler can set it; the loops test it between files and the callbacks hand it to the
    ''' workers.
    ''' </summary>
    Private _CancelFlag As Boolean = False
    ''' <summary>
    ''' Origin for GetElapsedString; each ProcessAction resets it, including chained calls, so the
    ''' clock restarts for every chained action.
    ''' </summary>
    Private _StartTime As DateTime = Now
    Private _InitialFolder As String = ""
    Private _CurrentObject As String = ""
    Private _CurrentPart As Integer = 0
    ''' <summary>
    ''' Evaluated once when the instance is created; later changes in connectivity are not seen by
    ''' the bin loops.
    ''' </summary>
    Private Online As Boolean = mInternetConnection.IsOnline()
    Private TOptions As MP3GToolz4.Utilities.ConfigOptions.ToolzOptions
    ''' <summary>
    ''' Created with the instance and reused by ReceiveSearchResults; the callbacks read its result
    ''' count for the overall percentage.
    ''' </summary>
    Private Search As New ZenviMex.AppBlocks.WindowsForms.FileSearch(AddressOf SearchProgress)
    Private ST As StatusHandler

#End Region

    Private _OutputFolder As String = ""
    <System.ComponentModel.Category("Properties"), _
     System.ComponentModel.Description("Returns/Sets OutputFolder Property"), _
     System.ComponentModel.DesignOnly(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Browsable(True)> _
    Public Property OutputFolder() As String
        Get
            Return _OutputFolder
        End Get
        Set(ByVal Value As String)
            _OutputFolder = Value
        End Set
    End Property

    Private _DiscNumber As String = ""
    <System.ComponentModel.Category("Properties"), _
     System.ComponentModel.Description("Returns/Sets DiscNumber Property"), _
     System.ComponentModel.DesignOnly(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Browsable(True)> _
    Public Property DiscNumber() As String
        Get
            Return _DiscNumber
        End Get
        Set(ByVal Value As String)
            _DiscNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Window handle given to the rip, bin-writing and encoding workers; the rip worker receives it
    ''' as a 32-bit integer.
    ''' </summary>
    Private _FormHandle As IntPtr
    <System.ComponentModel.Category("Properties"), _
     System.ComponentModel.Description("Returns/Sets FormHandle Property"), _
     System.ComponentModel.DesignOnly(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Browsable(True)> _
    Public Property FormHandle() As IntPtr
        Get
            Return _FormHandle
        End Get
        Set(ByVal Value As IntPtr)
            _FormHandle = Value
        End Set
    End Property

    Private _TracksToInclude As String = "All" 'All, 1, 1-5
    <System.ComponentModel.Category("Properties"), _
     System.ComponentModel.Description("Returns/Sets TracksToInclude Property"), _
     System.ComponentModel.DesignOnly(False), _
     System.ComponentModel.DefaultValue(""), _
     System.ComponentModel.Bindable(False), _
     System.ComponentModel.ReadOnly(False), _
     System.ComponentModel.Browsable(True)> _
    Public Property TracksToInclude() As String
        Get
            Return _TracksToInclude
        End Get
        Set(ByVal Value As String)
            _TracksToInclude = Value
        End Set
    End Property

    ''' <summary>
    ''' Signature of the status callback. filePercent carries a negative phase code during setup and
    ''' search, elapsedTime sometimes holds only "mm:ss" or a speed suffix, and cancelFlag is by
    ''' reference so the receiver can ask for the job to stop.
    ''' </summary>
    Public Delegate Sub StatusHandler(ByVal filePercent As Integer, ByVal totalPercent As Integer, ByVal operation As String, ByVal elapsedTime As String, ByRef cancelFlag As Boolean)

End Class
