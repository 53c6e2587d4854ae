Namespace DownloadManager
''' <summary>
''' Handler signature whose only argument is the DownloadItem raising it.
''' </summary>
Public Delegate Sub DownloadCompletedEvent(ByVal sender As DownloadItem)
End Namespace
