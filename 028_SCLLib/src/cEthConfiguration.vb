''' <summary>
''' Holds one Ethernet interface setup: subnetwork, addressing, gateway, media and timeout as
''' strings, plus a connected flag and port numbers.
''' </summary>
Public Class cEthConfiguration
    Public SubNetWorkName As String = String.Empty
    Public IPAddress As String = String.Empty
    Public SubNetMask As String = String.Empty
    Public Gateway As String = String.Empty
    Public DefaultMedia As String = String.Empty
    Public Timeout As String = String.Empty
    Public Connected As Boolean = False
    Public Ports As Integer() = {}
End Class
