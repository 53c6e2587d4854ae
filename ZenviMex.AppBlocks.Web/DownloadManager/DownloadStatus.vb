Namespace DownloadManager
''' <summary>
''' Two states only; Running is the first member, so it is zero and the default value.
''' </summary>
Public Enum DownloadStatus
	Running
	Paused
End Enum
End Namespace
