' Exposes the appSettings entry named dsn through a shared property, read afresh under a type-wide
' lock on every get.
Option Strict On
Option Explicit On

Imports System
Imports System.Configuration


Public Class Config

	Private Sub New()
	End Sub

	Public Shared Property Dsn() as string
		get
			SyncLock GetType(Config)
				Return System.Configuration.ConfigurationSettings.AppSettings("dsn")
			End SyncLock
		End Get
		set(ByVal Value As String)
		End set	
	End Property 
		
End Class
