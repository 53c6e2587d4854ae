Namespace DownloadManager
' The item a download event reports on.
Public Class DownloadItem
End Class
End Namespace
