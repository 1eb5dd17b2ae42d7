Public Class cExternalReference
    Public SrcLDInst As String = String.Empty
    Public SrcIEDName As String = String.Empty
    Public SrcPath As cPath = New cPath
    Public InternalAddress As String = String.Empty
    Public InternalAddress_FC As String = String.Empty
    Public Binding_type As String = String.Empty
    Public Service_type As String = String.Empty

    ' Used only when creating IEC100Binding
    Public Const DEFAULT_MAC As String = "01-0C-CD-01-00-00"
    Public DsRef As String = String.Empty
    Public GooseID As String = String.Empty
    Public GooseName As String = String.Empty
    Public Multiplier As String = ""
    Public SIUnit As String = ""
    ''' <summary>
    ''' Starts as DEFAULT_MAC, not empty, so a reference that is never set still carries that
    ''' address.
    ''' </summary>
    Public MACAddress As String = DEFAULT_MAC
    ''' <summary>
    ''' AppID and ConfRev are unsigned, so they cannot hold negative values.
    ''' </summary>
    Public AppID As UInteger = 0
    Public ConfRev As UInteger = 0


    ' in case Binding type is goose
    Public DataObjectIndex As UInteger = 1          ' Dataset ref is mandatory to read data
    Public DataAttributeIndex As UInteger = 1
    Public DataType As enumGSEBaseType = enumGSEBaseType.Unknown
    Public QualObjectFlag As Boolean = False
    ''' <summary>
    ''' The quality indexes start at 0, while the data indexes above start at 1.
    ''' </summary>
    Public QualObjectIndex As UInteger = 0
    Public QualAttributeIndex As UInteger = 0

    ' Advanced GOOSE parameters (FFL to SBOX)
    Public Expression As enumExpression = enumExpression.EQUAL
    Public TargetValue As Integer = 1  ' mandabory to negotiation, This parameter can be 0 = FALSE, 1 = TRUE (BINARY), or 0 for others
    Public DefaultValue As enumDefaultValue = enumDefaultValue.False  ' mandatory  

    ' in case Binding type is Fast_GOOSE

    Public Quality_mask As UInteger = 0

End Class
