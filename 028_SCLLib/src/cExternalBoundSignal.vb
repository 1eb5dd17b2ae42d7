''' <summary>
''' Ties an external reference to the logical device and node it is bound to.
''' </summary>
Public Class cExternalBoundSignal
    Public ExtRef As New cExternalReference
    Public LDName As New cLogicalDeviceID
    Public LNName As New cLogicalNodeID
    Public Binding_type As String = String.Empty
End Class
