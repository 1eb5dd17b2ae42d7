''' <summary>
''' Serializable logical node identity. SCL_name joins prefix, class and instance, so "", "XCBR" and
''' "1" give "XCBR1".
''' </summary>
<Serializable>
Public Class cLogicalNodeID
    Public Prefix As String = String.Empty
    Public lnClass As String = String.Empty
    Public Inst As String = String.Empty
    Public Publishing_PB_Dataset As Boolean = False

    Public ReadOnly Property SCL_name As String
        Get
            Return Prefix & lnClass & Inst
        End Get
    End Property

End Class
