''' <summary>
''' Serializable parts of an IED name reference; every field starts as Nothing, not as an empty
''' string.
''' </summary>
<Serializable>
Public Class cIEDName
    Public ApRef As String = Nothing
    Public LdInst As String = Nothing
    Public Prefix As String = Nothing
    Public LnClass As String = Nothing
    Public LnInst As String = Nothing
    Public Value As String = Nothing
End Class
