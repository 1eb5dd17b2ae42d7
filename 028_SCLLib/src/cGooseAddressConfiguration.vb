''' <summary>
''' Serializable GOOSE addressing for one subnetwork. The MAC, application ID, VLAN values and
''' min/max times are stored as text, alongside connection and publish flags and an increment
''' defaulting to &amp;H384.
''' </summary>
<Serializable>
Public Class cGooseAddressConfiguration
    Public SubNetWorkName As String = String.Empty
    Public MACAddress As String = String.Empty
    Public AppID As String = String.Empty
    Public VLANPriority As String = String.Empty
    Public VLANIdentifier As String = String.Empty
    Public MinTime As String = String.Empty
    Public MaxTime As String = String.Empty
    Public Connected As Boolean = False
    Public Increment As UInteger = &H384
    Public bPublish As Boolean = False
End Class
