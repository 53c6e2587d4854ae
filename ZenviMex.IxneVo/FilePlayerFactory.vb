' Chooses a player for a media file by its extension, finds a file whose drive letter may have
' changed, and starts or shuts down the BASS library.
Imports System
Imports System.IO
Imports Un4seen.BassLib21

Public NotInheritable Class FilePlayerFactory


    ''' <summary>
    ''' Space-separated extension lists that OpenFile searches as plain text.
    ''' </summary>
    Private Shared VideoURLs As String = ".mpeg .mpg .wmv .asf .vob .cdg .bin"
    Private Shared AudioURLs As String = ".mp3 .wav .ogg .wma .mp2 .cda"

    Public Shared Function OpenFile(ByVal filename As String) As iFilePlayer
        Dim ext As String = Path.GetExtension(filename).ToLower(System.Globalization.CultureInfo.CurrentCulture)

        ' Audio is tested first, so .cda opens as audio. A name with no extension gives "", which
        ' IndexOf finds at position 0, so it also opens as an AudioPlayer.
        If AudioURLs.IndexOf(ext) > -1 Then
            ' False means this player relies on BASS having already been initialised, for example
            ' through InitBass.
            Dim ap As iFilePlayer = New AudioPlayer(False)
            ap.Filename = filename

            Return ap
        ElseIf VideoURLs.IndexOf(ext) > -1 Then
            Dim ap As iFilePlayer = New VideoPlayer
            ap.Filename = filename
            Return ap
        Else
            Return Nothing
        End If

    End Function

    Public Shared Function ResolveFilename(ByVal filename As String) As String
        ' simplest case : file exists
        Dim tmp As String = ""

        If File.Exists(filename) Then
            Return filename
        End If
        Dim drives As String()
        drives = Directory.GetLogicalDrives()

        ' Floppy drives A: and B: are skipped. The first drive that holds the re-rooted path wins,
        ' and "" means no drive had it.
        For i As Integer = 0 To drives.Length - 1
            If drives(i).ToUpper(System.Globalization.CultureInfo.CurrentCulture) <> "A:\" And drives(i).ToUpper(System.Globalization.CultureInfo.CurrentCulture) <> "B:\" Then
                Try
                    ' Drops the root, e.g. D:\Music\a.mp3 on E:\ → E:\Music\a.mp3; a name without
                    ' a root is tried whole. A name GetPathRoot refuses, such as "", is skipped.
                    tmp = drives(i) & filename.Substring(Path.GetPathRoot(filename).Length)
                    If File.Exists(tmp) Then

                        Return tmp
                    End If
                Catch exc As Exception ' eat it

                End Try 'Exists
            End If 'Not floppy
        Next i
        Return ""
    End Function

    Public Shared Sub InitBass()
        Dim B As Bass = New Bass
        Dim BB As Bass.BassBool
        ' Device 1 at 44100 Hz, the same start-up AudioPlayer performs when built with True.
        BB = Bass.BASS_Init(1, 44100, 0, 0, 0)
        BB = Bass.BASS_Start()
        BB = 0
        B = Nothing
    End Sub

    Public Shared Sub TerminateBass()
        Dim B As Bass = New Bass
        Dim BB As Bass.BassBool
        ' Stops output and then releases the library.
        Bass.BASS_Stop()
        Bass.BASS_Free()
        BB = 0
        B = Nothing
    End Sub


End Class
