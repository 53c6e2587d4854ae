Namespace DownloadManager
''' <summary>
''' Handler signature carrying the item, an integer progress and a single-precision rate.
''' </summary>
Public Delegate Sub DownloadProgressEvent(ByVal sender As DownloadItem, ByVal progress As Integer, ByVal rate As Single)
End Namespace
