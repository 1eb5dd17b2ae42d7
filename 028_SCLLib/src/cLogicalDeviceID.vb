''' <summary>
''' Serializable logical device identifier holding only its instance name.
''' </summary>
<Serializable>
Public Class cLogicalDeviceID
    Public Inst As String = String.Empty
End Class
