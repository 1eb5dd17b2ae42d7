''' <summary>
''' One VLAN's settings: name, an ID defaulting to "0", IP addressing strings and member port
''' numbers.
''' </summary>
Public Class cVLANConfiguration
    Public VLANName As String = String.Empty
    Public VLANId As String = CStr(0)
    Public IPAddress As String = String.Empty
    Public SubNetMask As String = String.Empty
    Public Gateway As String = String.Empty
    Public Ports As Integer() = {}
End Class
