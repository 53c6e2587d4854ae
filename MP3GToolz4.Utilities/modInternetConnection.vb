' Asks WinINet's InternetGetConnectedState whether the machine is online and whether the
' connection goes through a LAN, a proxy or a modem. Each function makes its own call, so each
' result reflects the state at that moment, and separate calls may disagree.
Option Explicit On
Module mInternetConnection

    ' Windows prr038.doc MSDN Papers: Troubleshooting & Manipulating TCP/IP
    '
    ' Checking for Internet Connections
    Public Const INTERNET_CONNECTION_LAN As Integer = &H2
    Public Const INTERNET_CONNECTION_MODEM As Integer = &H1
    Public Const INTERNET_CONNECTION_PROXY As Short = &H4
    Public Const INTERNET_CONNECTION_MODEM_BUSY As Short = &H8

    'tests URL connection !
    Declare Function InternetGetConnectedState Lib "wininet.dll" (ByRef lpSFlags As Integer, ByVal dwReserved As Integer) As Integer

    Public Function IsOnline() As Boolean
        Dim flags As Integer
        IsOnline = False
        ' A nonzero return from the API converts to True because this file does not use Option
        ' Strict.
        If InternetGetConnectedState(flags, 0) Then
            IsOnline = True
        End If
    End Function

    Public Function ViaLAN() As Boolean
        Dim flags As Integer
        ViaLAN = False
        InternetGetConnectedState(flags, 0)
        ' retrieve connection speed.
        If (flags And INTERNET_CONNECTION_LAN) Then
            ViaLAN = True
        End If
    End Function
    Public Function ViaProxy() As Boolean
        Dim flags As Integer
        ViaProxy = False
        InternetGetConnectedState(flags, 0)
        If (flags And INTERNET_CONNECTION_PROXY) Then
            ViaProxy = True
        End If
    End Function
    Public Function ViaModem() As Boolean
        Dim flags As Integer
        ViaModem = False
        InternetGetConnectedState(flags, 0)
        If (flags And INTERNET_CONNECTION_MODEM) Then
            ViaModem = True
        End If
    End Function
End Module
