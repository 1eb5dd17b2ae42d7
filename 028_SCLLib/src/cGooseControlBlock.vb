<Serializable>
Public Class cGooseControlBlock
    Public Name As String = String.Empty
    Public Desc As String = String.Empty
    Public DataSet As String = String.Empty
    Public ConfRev As String = String.Empty
    Public Type As String = String.Empty
    Public GoID As String = String.Empty
    Public fixedOffs As String = String.Empty
    Public LDName As New cLogicalDeviceID
    Public LNName As New cLogicalNodeID

    ' Oringinal goose parameters (RIO, BCU)
    Public OriName As String
    Public OriGoID As String

    ''' <remarks>Only used in RIO? Not linked to a GSE control block but to a DO of Type IEDName?</remarks>
    Public IEDName As cIEDName = Nothing

End Class
