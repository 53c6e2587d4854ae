' A dialog that loads one song record, selected by IncNo, into its fields, and lets the user
' preview the file, detect its tempo and set cue points from the playback position. On first
' activation LoadInformation queries the database and fills the controls; the genre list has
' already been filled by Load so the stored genre can be matched. One player from
' FilePlayerFactory is created on Play and shared by the timer, the track bar and the cue buttons,
' then released on close or when another file is browsed. BPM detection opens its own BASS decode
' stream, apart from the preview player. OK only sets DialogResult; the edited values stay in the
' controls.
Imports ZenviMex.IxneVo.Data
Imports System.Drawing.Drawing2D
Imports System.IO

Imports Un4seen.BassLib21

Public Class MediaInfoEditor
    ''' <summary>
    ''' Activated fires each time the form regains focus, so this flag limits LoadInformation to the
    ''' first activation.
    ''' </summary>
    Dim IsActivated As Boolean = False
    ''' <summary>
    ''' True between MouseDown and MouseUp on the track bar, so the timer does not drag the thumb
    ''' back while the user moves it.
    ''' </summary>
    Dim IsMoving As Boolean = False
    ''' <summary>
    ''' Nothing until the first Play and again after close or browse; every handler that uses it
    ''' checks for Nothing first.
    ''' </summary>
    Dim Player As iFilePlayer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Load runs before the first Activated, so the genre list is full by the time LoadInformation
    ''' looks for the stored genre.
    ''' </summary>
    Private Sub MediaInfoEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        tGenre.Items.Clear()
        Dim c As Integer
        For c = 0 To _Genres.Length - 1
            tGenre.Items.Add(_Genres(c))
        Next
    End Sub

    Private Sub MediaInfoEditor_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If IsActivated = False Then
            IsActivated = True
            ' Paints the form before the blocking database query, which runs under a wait cursor.
            Me.Refresh()
            Me.Cursor = Cursors.WaitCursor
            LoadInformation()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Stops and closes the player so preview playback does not outlive the dialog.
    ''' </summary>
    Private Sub MediaInfoEditor_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not Player Is Nothing Then
            Player.Stop()
            Player.Close()
            Player = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Polls the player: when there is none or it is not running, the controls are reset, and the
    ''' text check avoids reassigning "Stopped" every tick. When it is running, position 75 and
    ''' length 200 show as 00:01:15 over 00:03:20.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Player Is Nothing Then
            DisableNotPlaying()
            If lTime.Text <> "Stopped" Then lTime.Text = "Stopped"
        Else
            If Player.StreamState <> iFilePlayer.FilePlayState.Running Then
                DisableNotPlaying()
                If lTime.Text <> "Stopped" Then lTime.Text = "Stopped"
            Else
                lTime.Text = TimeSpan.FromSeconds(Player.StreamPosition).ToString & vbCrLf & TimeSpan.FromSeconds(Player.StreamLength).ToString
                ' A disabled track bar marks a playback that has just started, since
                ' DisableNotPlaying disables it; setup then runs once per start. A length of 200
                ' gives a maximum of 200 and a tick every 20.
                If TrackBar1.Enabled = False Then
                    If TrackBar1.Maximum <> Player.StreamLength Then
                        TrackBar1.Maximum = Player.StreamLength
                        TrackBar1.TickFrequency = CInt(Player.StreamLength) / 10
                    End If
                    TrackBar1.Enabled = True
                    bPlay.Enabled = False
                    bStop.Enabled = True
                End If
                If IsMoving = False Then
                    TrackBar1.Value = Player.StreamPosition
                End If
            End If
        End If
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
    End Sub

    Private Sub TrackBar1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBar1.MouseDown
        IsMoving = True
    End Sub

    ''' <summary>
    ''' Seeks to the thumb value, which uses the same units as StreamPosition and StreamLength;
    ''' without a player only the drag flag is cleared.
    ''' </summary>
    Private Sub TrackBar1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBar1.MouseUp
        If Player Is Nothing Then
            IsMoving = False
            Return
        End If
        Player.StreamPosition = TrackBar1.Value
        IsMoving = False
    End Sub

    Private Sub tTitle_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tTitle.TextChanged
        Me.Text = tTitle.Text & " - Media Info Editor"
    End Sub

    Private Sub pRating_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pRating.MouseDown
    End Sub

    ''' <summary>
    ''' Handles the click only, so passing the mouse over the picture leaves the rating as chosen.
    ''' </summary>
    Private Sub pRating_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pRating.MouseDown
        ' Dividing by 13 gives a Double that is rounded on conversion, so a click at x = 20 gives
        ' 1.54 and selects index 2.
        tRating.SelectedIndex = e.X / 13
    End Sub

    ''' <summary>
    ''' Shows the image of one of six holder controls for index 0 to 5; any other index, such as -1,
    ''' leaves the picture unchanged.
    ''' </summary>
    Private Sub tRating_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tRating.SelectedIndexChanged
        Select Case tRating.SelectedIndex
            Case 0
                pRating.Image = Rating0.Image
            Case 1
                pRating.Image = Rating1.Image
            Case 2
                pRating.Image = Rating2.Image
            Case 3
                pRating.Image = Rating3.Image
            Case 4
                pRating.Image = Rating4.Image
            Case 5
                pRating.Image = Rating5.Image
        End Select
    End Sub

    Dim _IncNo As System.Data.SqlTypes.SqlInt16
    ''' <summary>
    ''' Key of the record to show; it must be set before the form is first activated, because
    ''' LoadInformation reads it only then.
    ''' </summary>
    Public Property IncNo() As System.Data.SqlTypes.SqlInt16
        Set(ByVal Value As System.Data.SqlTypes.SqlInt16)
            _IncNo = Value
        End Set
        Get
            Return _IncNo
        End Get
    End Property
    ''' <summary>
    ''' Fetches the record whose IncNo matches exactly. If none is found, the three tabs are
    ''' disabled and the fields stay empty.
    ''' </summary>
    Private Sub LoadInformation()
        Dim Manager As New DataManager(Config.Dsn)
        Manager.QueryCriteria.And(JoinPath.DJMusic.Columns.IncNo, _IncNo, OrmLib.MatchType.Exact)
        Dim Song As DJMusic = Manager.GetDJMusic

        If Song Is Nothing Then
            Manager = Nothing
            Tab1.Enabled = False
            Tab2.Enabled = False
            Tab3.Enabled = False
            Exit Sub
        End If

        ' The stored path and file name are joined directly and then passed to ResolveFilename.
        tFilename.Text = FilePlayerFactory.ResolveFilename(Song.FilePath.ToString & Song.Filename.ToString)
        tArtist.Text = Song.Artist.ToString
        tAlbum.Text = Song.Album.ToString
        tComment.Text = Song.Comment.ToString
        ' Setting Text first keeps a genre that is not in the list visible; the loop then selects
        ' the first item with exactly the same text.
        tGenre.Text = Song.Genre.ToString

        'Genre
        Dim c As Integer
        For c = 0 To tGenre.Items.Count - 1
            If CType(tGenre.Items(c), String) = Song.Genre.ToString Then
                tGenre.SelectedIndex = c
                Exit For
            End If
        Next

        'Rating
        For c = 0 To 5
            ' The rating is compared as text against 0 to 5; any other value leaves the rating
            ' unselected and its picture unchanged.
            If Song.Rating.ToString = c.ToString Then
                tRating.SelectedIndex = c
            End If
        Next

        tTitle.Text = Song.Title.ToString
        ' Sets the caption even when the title text is unchanged and TextChanged does not fire.
        Me.Text = tTitle.Text & " - Media Info Editor"
        tTrackNo.Text = Song.TrackNo.ToString

        tTrackYear.Text = Song.TrackYear.ToString
        ' Stored cue values are shown as they are; the cue buttons later overwrite them from the
        ' player in the same units.
        tCueIn.Text = Song.CueIn.ToString
        tCueOut.Text = Song.CueOut.ToString

        tPostIn.Text = Song.PostIn.ToString
        tPostOut.Text = Song.PostOut.ToString

        Song = Nothing
        Manager = Nothing
    End Sub

    ''' <summary>
    ''' Besides resetting the controls, disabling the track bar lets the timer set it up again on
    ''' the next running tick.
    ''' </summary>
    Public Sub DisableNotPlaying()
        TrackBar1.Value = 0
        TrackBar1.Enabled = False
        bPlay.Enabled = True
        bStop.Enabled = False
    End Sub

    ''' <summary>
    ''' Genres are stored and matched as text, so only the names matter here; "Fusion" appears
    ''' twice, and the match always selects its first position.
    ''' </summary>
    Dim _Genres As String() = {"Blues", "Classic Rock", "Country", "Dance", "Disco", "Funk", _
            "Grunge", "Hip-Hop", "Jazz", "Metal", "New Age", "Oldies", "Other", "Pop", _
            "R&B", "Rap", "Reggae", "Rock", "Techno", "Industrial", "Alternative", "Ska", _
            "Death Metal", "Pranks", "Soundtrack", "Euro-Techno", "Ambient", "Trip-Hop", _
            "Vocal", "Jazz+Funk", "Fusion", "Trance", "Classical", "Instrumental", "Acid", _
            "House", "Game", "Sound Clip", "Gospel", "Noise", "Alt. Rock", "Bass", "Soul", _
            "Punk", "Space", "Meditative", "Instrum. Pop", "Instrum. Rock", "Ethnic", "Gothic", _
            "Darkwave", "Techno-Indust.", "Electronic", "Pop-Folk", "Eurodance", "Dream", _
            "Southern Rock", "Comedy", "Cult", "Gangsta", "Top 40", "Christian Rap", "Pop/Funk", _
            "Jungle", "Native American", "Cabaret", "New Wave", "Psychadelic", "Rave", "Showtunes", _
            "Trailer", "Lo-Fi", "Tribal", "Acid Punk", "Acid Jazz", "Polka", "Retro", "Musical", _
            "Rock & Roll", "Hard Rock", "Folk", "Folk/Rock", "National Folk", "Swing", "Fusion", _
            "Bebob", "Latin", "Revival", "Celtic", "Bluegrass", "Avantgarde", "Gothic Rock", _
            "Progress. Rock", "Psychadel. Rock", "Symphonic Rock", "Slow Rock", "Big Band", _
            "Chorus", "Easy Listening", "Acoustic", "Humour", "Speech", "Chanson", "Opera", _
            "Chamber Music", "Sonata", "Symphony", "Booty Bass", "Primus", "Porn Groove", _
            "Satire", "Slow Jam", "Club", "Tango", "Samba", "Folklore", "Ballad", "Power Ballad", _
            "Rhythmic Soul", "Freestyle", "Duet", "Punk Rock", "Drum Solo", "A Capella", "Euro-House", _
            "Dance Hall", "Goa", "Drum & Bass", "Club-House", "Hardcore", "Terror", "Indie", _
            "BritPop", "Negerpunk", "Polsk Punk", "Beat", "Christian Gangsta Rap", "Heavy Metal", _
            "Black Metal", "Crossover", "Contemporary Christian", "Christian Rock", "Merengue", _
            "Salsa", "Thrash Metal", "Anime", "Jpop", "Synthpop", "Unknown", "Video"}
    ''' <summary>
    ''' Called by BASS_FX during detection. CShort rounds, so 42.6 shows as 43, and Refresh repaints
    ''' the label because the UI thread is busy inside the decode call.
    ''' </summary>
    Public Sub BPMPROCESSPROC_Handler(ByVal chan As Integer, ByVal percent As Single)
        lTime.Text = "Detecting... " & CShort(percent).ToString & "%"
        lTime.Refresh()
    End Sub

    ''' <summary>
    ''' Returns an empty string when the dialog is not confirmed with OK; callers test for that.
    ''' </summary>
    Private Function ShowOpenDialog(ByVal initialPath As String, ByVal filter As String, ByVal filterIndex As Integer, ByVal frm As Form, ByVal filename As String) As String
        Dim res As DialogResult = DialogResult.Retry
        Dim diag As New OpenFileDialog
        Dim newpath As String = ""

        diag.Filter = filter
        diag.FilterIndex = filterIndex
        diag.InitialDirectory = initialPath
        diag.FileName = filename

        res = diag.ShowDialog(frm)

        If res = DialogResult.OK Then
            newpath = diag.FileName
        End If
        diag.Dispose()
        diag = Nothing
        Return newpath
    End Function

#Region "System Buttons"
    ''' <summary>
    ''' Nothing is saved here; the dialog only reports OK and closes.
    ''' </summary>
    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub bCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region "Preview Player"
    Private Sub bPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPlay.Click
        If Player Is Nothing Then
            ' The player is created on the first Play and reused after that. It is released when
            ' the dialog closes or another file is chosen.
            Player = FilePlayerFactory.OpenFile(tFilename.Text)
            ' No player takes a file of another type, so there is nothing to play.
            If Player Is Nothing Then Return

            ' The Detect BPM button is enabled only for players that report DSP support.
            If Player.SupportsDSP = False Then
                bDetectBPM.Enabled = False
            Else
                bDetectBPM.Enabled = True
            End If

            Player.VideoOutput = Preview
            Player.Load()
            Player.VideoOutput = Preview
        End If
        ' VideoOutput is assigned again before every Play, including when an existing player is
        ' reused.
        Player.VideoOutput = Preview
        Player.Play()
    End Sub

    Private Sub bStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bStop.Click
        If Player Is Nothing Then Return
        ' Stop keeps the player open so the next Play reuses it; the timer sees that it is not
        ' running and resets the controls.
        Player.Stop()
    End Sub

    Private Sub bBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bBrowse.Click
        Dim file As String

        ' Opens in the folder of the current file, with that file preselected.
        file = ShowOpenDialog(IO.Path.GetDirectoryName(tFilename.Text), "All Files (*.*)|*.*", 0, Me, tFilename.Text)


        If file <> "" Then
            tFilename.Text = file
            ' The next Play opens the chosen file.
            If Not Player Is Nothing Then
                Player.Stop()
                Player.Close()
                Player = Nothing
            End If
        End If
    End Sub

#End Region

#Region "BPM Detection"
    ''' <summary>
    ''' Detection uses a decode-only stream of the file, separate from the preview player, and the
    ''' button stays disabled until it finishes.
    ''' </summary>
    Private Sub bDetectBPM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bDetectBPM.Click
        Me.Cursor = Cursors.WaitCursor
        bDetectBPM.Enabled = False
        Me.Refresh()

        Dim Bass As New Bass
        Dim Fx As New BassFX
        Dim fBpm As Single = 0f

        Dim Stream As Integer

        Dim length As Integer

        Stream = Bass.BASS_StreamCreateFile(CType(0, Bass.BassBool), _
            tFilename.Text, 0, 0, _
            Bass.StreamCreateFile.BASS_STREAM_DECODE)

        ' Length is in whole seconds and capped at 60, so a 200-second track is analysed from 0 to
        ' 60 and a 45-second one from 0 to 45.
        length = Bass.BASS_ChannelBytes2Seconds(Stream, _
                Bass.BASS_StreamGetLength(Stream))
        If length > 60 Then
            length = 60
        End If

        If Stream <> 0 Then ' successfull loaded
            fBpm = BassFX.BASS_FX_BPM_DecodeGet(Stream, 0F, length, 0, _
                2, _
                New BassFX.BPMPROCESSPROC(AddressOf BPMPROCESSPROC_Handler))
            ' A result of zero means no tempo was found; any other value is rounded to a whole
            ' number for display.
            If fBpm <> 0f Then
                tBPM.Text = CShort(fBpm).ToString
            Else
                MsgBox("Could not detect BPM..." & vbCrLf & tFilename.Text, MsgBoxStyle.Critical, "Detect BPM")
            End If
        Else 'on error
            MsgBox("Could not open file:" & vbCrLf & tFilename.Text, MsgBoxStyle.Critical, "Detect BPM")
        End If

        ' Both frees run whether or not the stream opened or a tempo was found.
        BassFX.BASS_FX_BPM_Free(Stream)
        Bass.BASS_StreamFree(Stream)
        Fx = Nothing
        Me.Cursor = Cursors.Default
        bDetectBPM.Enabled = True
    End Sub
#End Region

#Region "Cue Points"
    Private Sub bCueIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCueIn.Click
        If Player Is Nothing Then Return
        ' Cue in takes the current position as it is.
        tCueIn.Text = Player.StreamPosition.ToString
    End Sub

    Private Sub bCueOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCueOut.Click
        If Player Is Nothing Then Return
        ' Cue out is stored as the time remaining: length 200 at position 185 gives 15.
        tCueOut.Text = (Player.StreamLength - Player.StreamPosition).ToString
    End Sub

    Private Sub bPostIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPostIn.Click
        If Player Is Nothing Then Return
        tPostIn.Text = Player.StreamPosition.ToString
    End Sub

    Private Sub bPostOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bPostOut.Click
        If Player Is Nothing Then Return
        ' Post out is also stored as the time remaining after the current position, like cue out.
        tPostOut.Text = (Player.StreamLength - Player.StreamPosition).ToString
    End Sub


#End Region


End Class
