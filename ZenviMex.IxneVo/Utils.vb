Imports System.IO

''' <summary>
''' Drive and file helpers called by ToolzActions (MP3GToolz4.Utilities) and by Log.
''' </summary>
Public Class Utils

    ''' <summary>
    ''' The Win32_LogicalDisk DriveType codes (0 unknown ... 5 CD/DVD, 6 RAM disk).
    ''' </summary>
    Public Enum DriveType
        Unknown
        NoRootDirectory
        RemovableDisk
        LocalDisk
        NetworkDrive
        CDROMDrive
        RAMDisk
    End Enum

    ''' <summary>
    ''' The type of the drive that holds the folder: the drive with the longest root the folder's
    ''' full path starts with. System.IO.DriveType has the same codes.
    ''' </summary>
    Public Shared Function GetLocalDriveType(ByVal folder As String) As DriveType
        Dim sep As Char = Path.DirectorySeparatorChar
        Dim full As String = Path.GetFullPath(folder).TrimEnd(sep) & sep
        Dim best As DriveInfo = Nothing
        For Each d As DriveInfo In DriveInfo.GetDrives()
            Dim root As String = d.Name.TrimEnd(sep) & sep
            If full.StartsWith(root, StringComparison.OrdinalIgnoreCase) AndAlso (best Is Nothing OrElse root.Length > best.Name.TrimEnd(sep).Length + 1) Then best = d
        Next
        If best Is Nothing Then Return DriveType.Unknown
        Return CType(best.DriveType, DriveType)
    End Function

    ''' <summary>
    ''' Deletes the file; a failure is ignored.
    ''' </summary>
    Public Shared Sub FileDelete(ByVal path As String)
        Try
            File.Delete(path)
        Catch ex As Exception
        End Try
    End Sub

End Class
