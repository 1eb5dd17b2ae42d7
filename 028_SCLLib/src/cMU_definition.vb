Public Class cMU_definition
    ' Describe SMV of a MU logical node, ie &&&@..MAC Address:App ID:Conf Rev:0X4000:.LDname/LLN0.$SV$.SMVName (&&&@..TEST_0800:4000:4000:4000:LD01/LLN0.$SV$.SMVName)
    Private Const MACAddressIndex As Integer = 0
    Private Const AppIdIndex As Integer = 1
    Private Const ConfRevIndex As Integer = 2
    Private Const SMVIdentifierIndex As Integer = 3
    Public Type As String = String.Empty
    Public Value As String = String.Empty

    Public Sub ChangeMACAddress(ByVal MACAddress As String)
        ChangeValueAtIndex(MACAddressIndex, MACAddress)
    End Sub

    Public Sub ChangeAppId(ByVal AppId As String)
        ChangeValueAtIndex(AppIdIndex, AppId)
    End Sub

    Public Sub ChangeConfRev(ByVal ConfRev As String)
        ChangeValueAtIndex(ConfRevIndex, ConfRev)
    End Sub

    ''' <summary>
    ''' Field 3 becomes "LdInst/LLN0.CbName", so LD01 and SMV1 give "LD01/LLN0.SMV1".
    ''' </summary>
    Public Sub ChangeSMVIdentifier(ByVal LdInst As String, ByVal CbName As String)
        Dim SMVIdentifier As String = String.Format("{0}/LLN0.{1}", LdInst, CbName)
        ChangeValueAtIndex(SMVIdentifierIndex, SMVIdentifier)
    End Sub

    ''' <summary>
    ''' Replaces one colon-separated field and joins the parts again. For example, "A:B:C" with
    ''' index 1 and "X" gives "A:X:C". An index past the last field leaves Value unchanged. A new
    ''' value that contains a colon adds fields and shifts every later index.
    ''' </summary>
    Private Sub ChangeValueAtIndex(ByVal Index As UInteger, ByVal NewValue As String)
        ' NOte: value is formatted as defined in the MU Service attribute (SCL 4th edition)
        ' i.e MAC address:App Id:ConfRev:VLAN_ID:VLAN_PRIO:APDU Length:Dest Address:SVID

        Dim Content() As String = Value.Split(":")

        If Index < Content.Length Then
            Content(Index) = NewValue
            Value = String.Join(":", Content)
        End If

    End Sub

End Class
