' Copies report control block settings from the MCL configuration model into an SCL object tree
' whose concrete types come from the generic SCLType parameter. PatchReportControlBlocks finds the
' IED server and walks each MCL block to its logical node. There it picks the SCL ReportControl
' whose private "oriName" value equals the block's OrgName_ed2, then overwrites that control's
' fields and hands trigger options and optional fields to other members. It then chooses a
' reserved-client routine from the Type text of the RptEnabled private entries;
' PatchSingleReportClient handles the single-client case. SCL members are reached late-bound
' through Object, which needs Option Strict Off.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Xml
Namespace SCL_Processor3_1

Partial Public Class cSCLExport3_1
Inherits cSclMCL
#Region "Specific Document Processing Functions"
#Region "Processing Function for MCD Sections"
#Region "Function Definitions For Class Restricted"
    ''' <summary>
    ''' Does nothing unless the MCL holds at least one definition and marks them configurable; SCL
    ''' is the root object of the SCL tree and is changed in place.
    ''' </summary>
    Protected Overrides Sub PatchReportControlBlocks(Of SCLType)(ByVal MCL As MCLLib.cMCLData, ByRef SCL As Object)

        Dim SCLIedServer As Object
        ' Starts False, so the OriginalPN marker step runs for every block unless the first IED's
        ' type matches the pattern below.
        Dim P40ProFile As Boolean = False

        If MCL.ReportControlBlock.Definitions.Length > 0 Then ' If there are report control blocks
            If MCL.ReportControlBlock.Are_configurable = True Then 'If report control blocks can be configured

                RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_RCB)
                ' Stores the section name in shared state before any patching begins, so it names
                ' this section while the blocks are processed.
                m_LastProcessedSection = "Report Control Blocks"

                'Detecting if the file is for a P40 Agile device
                SCLIedServer = FindIEDServer(Of SCLType)(SCL)
                ' Without an IED server the whole section is skipped and the SCL tree is left
                ' unchanged.
                If SCLIedServer IsNot Nothing Then
                    'Detecting if the file is for a P40 Agile device
                    If SCL.IED(0).Type Like "P?4*" Then
                        P40ProFile = True ' SCL file is for a P40 Agile device and thus does not need the PATCHES for the enable relay
                    End If
                    'Searching each RCB 
                    For Each RCB As MCLLib.cReport_Control_Block In MCL.ReportControlBlock.Definitions
                        Dim SCLReportControl As Object
                        Dim SCLReportControlBlock As Object
                        ' Holds the matched control's "oriName" value, which the marker step below
                        ' reuses as the oriName attribute.
                        Dim SCLRCBID As String = ""
                        'Finding the Report Control blocks
                        SCLReportControl = FindLogicalNode(SCLIedServer, RCB.LD_inst, RCB.LN_inst) 'Search for  LN name structure
                        If SCLReportControl IsNot Nothing Then
                            If SCLReportControl.ReportControl IsNot Nothing Then
                                For Each SCLReportControlBlock In SCLReportControl.ReportControl
                                    'Comparing ID of report in SCL and report definition ed2 file
                                    SCLRCBID = FindPvtValue(Of SCLType)(SCLReportControlBlock.Private, "oriName")
                                    ' The comparison is ordinal and case-sensitive, and two
                                    ' Nothing values count as equal. The first match is updated
                                    ' and the inner loop then exits.
                                    If String.Equals(SCLRCBID, RCB.OrgName_ed2) Then
                                        'Found the necessary report block. Updating values
                                        SCLReportControlBlock.name = RCB.Name
                                        SCLReportControlBlock.confRev = RCB.ConfRev
                                        If IsValidDatasetReference(MCL.IEDDetails.IEDName, SCLIedServer, RCB.Dataset) = True Then
                                            ' Keeps only the text after the last "$":
                                            ' "LD0/LLN0$DS1" becomes "DS1". With no "$",
                                            ' LastIndexOf gives -1, the start index is 0 and the
                                            ' whole reference is kept.
                                            SCLReportControlBlock.datSet = RCB.Dataset.Substring(RCB.Dataset.LastIndexOf("$") + 1)
                                        Else
                                            SCLReportControlBlock.datSet = String.Empty
                                        End If
                                        SCLReportControlBlock.rptID = RCB.Report_id
                                        ' Unset nullable timers leave the SCL block's existing
                                        ' BufTime and IntgPd untouched.
                                        If RCB.BufTime.HasValue = True Then
                                            SCLReportControlBlock.BufTime = RCB.BufTime
                                        End If
                                        If RCB.IntgPd.HasValue = True Then
                                            SCLReportControlBlock.IntgPd = RCB.IntgPd
                                        End If
                                        'Path elements on report control MMS level
                                        If RCB.Trigger_options IsNot Nothing Then
                                            PathReportControlTriggerOptions(Of SCLType)(RCB.Trigger_options, SCLReportControlBlock)
                                        End If
                                        If RCB.Option_fields IsNot Nothing Then
                                            PathReportControlOptionalFields(Of SCLType)(RCB.Option_fields, SCLReportControlBlock)
                                        End If
                                        'END**Path elements on report control MMS level

                                        'START**Patch for enable relay setting because last digit of P20,P30,P40



                                        If P40ProFile = False Then
                                            ' Works on a local copy of the Private array because
                                            ' Array.Resize builds a new array, which must be
                                            ' assigned back to the block afterwards.
                                            Dim PvtElements As tPrivate() = SCLReportControlBlock.Private
                                            Dim SCLFennoZaOrginalname As String = FindPvtValue(Of SCLType)(SCLReportControlBlock.Private, "oriRptID")
                                            ' The marker is added only when both the control's
                                            ' "oriName" and "oriRptID" private values are
                                            ' non-empty.
                                            If SCLRCBID <> "" And SCLFennoZaOrginalname <> "" Then
                                                ' Takes the text before the first "$" of the
                                                ' original report ID: "CLIENT01$brcb" gives
                                                ' "CLIENT01".
                                                Dim NameWithClientValue As String = SCLFennoZaOrginalname.Substring(0, SCLFennoZaOrginalname.IndexOf("$"))
                                                Dim PxSpecificPatched As Boolean = False
                                                ' An existing FennoZa:OriginalPN element in any
                                                ' Private entry means the block is already marked,
                                                ' so repeated exports add it only once.
                                                For Each SCLPrivateElmnt As tPrivate In PvtElements
                                                    If SCLPrivateElmnt.Elements IsNot Nothing Then
                                                        For Each XMLEle As System.Xml.XmlElement In SCLPrivateElmnt.Elements
                                                            If XMLEle.Name = "FennoZa:OriginalPN" Then
                                                                PxSpecificPatched = True
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                                If PxSpecificPatched = False Then
                                                    Dim PvT As New tPrivate
                                                    ' The two values go into the attributes unescaped,
                                                    ' so a quote, "<" or "&" in them makes LoadXml
                                                    ' throw. The namespace is declared inline so the
                                                    ' FennoZa prefix resolves in this standalone document.
                                                    Dim PvtElementData As String = Environment.NewLine & "<FennoZa:OriginalPN xmlns:FennoZa=""http://www.vendor.example/FennoZa/XMLSchema"" oriName=""" & SCLRCBID & """ oriPath=""" & NameWithClientValue & """/> " & Environment.NewLine
                                                    ' The markup is parsed into its own document, and
                                                    ' that document's root element becomes the single
                                                    ' element of the new Private entry.
                                                    Dim XmlDoc As New XmlDocument
                                                    XmlDoc.LoadXml(PvtElementData)
                                                    Dim XMLE(0) As System.Xml.XmlElement
                                                    XMLE(0) = XmlDoc.DocumentElement
                                                    PvT.Type = "JaldeMex-FennoZa-OriginalPN"
                                                    PvT.Elements = XMLE
                                                    ' Grows the array by one so the new entry sits after
                                                    ' all existing ones.
                                                    Array.Resize(PvtElements, PvtElements.Length + 1)
                                                    PvtElements(PvtElements.Length - 1) = PvT
                                                    SCLReportControlBlock.Private = PvtElements
                                                End If

                                            End If
                                        End If
                                        'END**Patch for enable relay setting because last digit of P20,P30,P40
                                        If SCLReportControlBlock.RptEnabled IsNot Nothing Then
                                            'Path the maximum number of enable clients in SCL
                                            SCLReportControlBlock.RptEnabled.Max = RCB.RptEnabled_ed2.Max

                                            ' Looks at the RptEnabled private entries in order.
                                            ' The first one whose Type is recognised picks the
                                            ' client routine, and the loop stops after that call.
                                            If SCLReportControlBlock.RptEnabled.Private IsNot Nothing Then
                                                For Each RptEnabledClient As Object In SCLReportControlBlock.RptEnabled.Private
                                                    'Now path enable client elements
                                                    Dim RptEnabledClientType As String
                                                    RptEnabledClientType = RptEnabledClient.Type
                                                    ' Entries of this type send every client to
                                                    ' PatchReportClients.
                                                    If RptEnabledClientType.Equals("FennoZa-ReservedClientsIPDetails") Then
                                                        PatchReportClients(Of SCLType)(RCB, SCLReportControlBlock)
                                                        Exit For
                                                    ElseIf RptEnabledClientType.StartsWith("IP of Reserved Client") Then
                                                        If RptEnabledClientType.Equals("IP of Reserved Client") Then
                                                            ' The base label with fewer than two MCL clients
                                                            ' (zero or one) takes the single-client routine. Two
                                                            ' or more clients fall through to the multi-client
                                                            ' path.
                                                            If RCB.RptEnabled_ed2.ReportClients.Count < 2 Then 'if it is single client
                                                                PatchSingleReportClient(Of SCLType)(RCB, SCLReportControlBlock)
                                                                Exit For
                                                            End If
                                                        End If

                                                        If RptEnabledClientType.Equals("IP of Reserved Client") Then
                                                            ' Adds ".1" to the first three entries' types: "IP
                                                            ' of Reserved Client" becomes "IP of Reserved
                                                            ' Client.1". A label that already ends in ".1" fails
                                                            ' the equality test, so later exports do not add the
                                                            ' suffix again.
                                                            SCLReportControlBlock.RptEnabled.Private(0).Type += ".1"
                                                            SCLReportControlBlock.RptEnabled.Private(1).Type += ".1"
                                                            SCLReportControlBlock.RptEnabled.Private(2).Type += ".1"
                                                        End If

                                                        ' Both the renamed base label and any label that
                                                        ' only starts with "IP of Reserved Client" reach
                                                        ' this routine.
                                                        PatchReportClientsPx40(Of SCLType)(RCB, SCLReportControlBlock)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If
                                        'REPORT CLIENTS
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fills the IP, subnet and gateway private texts and the first ClientLN entry of one SCL block
    ''' from the first MCL report client; SCLRCB is changed in place.
    ''' </summary>
    Protected Overridable Sub PatchSingleReportClient(Of SCLType)(ByVal MCLRCB As MCLLib.cReport_Control_Block, ByRef SCLRCB As Object)

        If SCLRCB.RptEnabled.Private IsNot Nothing Then
            For Each RptEnabledClient As Object In SCLRCB.RptEnabled.Private
                ' Every entry is checked against the first client's address; with no clients, the
                ' private texts keep their values.
                If MCLRCB.RptEnabled_ed2.ReportClients.Count > 0 Then
                    Dim RptClientAddress As MCLLib.cAddress = MCLRCB.RptEnabled_ed2.ReportClients(0).Address
                    ' Only these three exact type names are written; other private entries are
                    ' left as they are.
                    Select Case RptEnabledClient.Type
                        Case "IP of Reserved Client"
                            RptEnabledClient.Text = RptClientAddress.IPAddress
                        Case "IP-SUBNET of Reserved Client"
                            RptEnabledClient.Text = RptClientAddress.SubNetMask
                        Case "IP-GATEWAY of Reserved Client"
                            RptEnabledClient.Text = RptClientAddress.Gateway
                    End Select
                    RptClientAddress = Nothing
                End If
            Next
        End If
        ' With no ClientLN array yet, one of length one is built through reflection, since the
        ' concrete tClientLN type lives beside SCLType.
        If SCLRCB.RptEnabled.ClientLN Is Nothing Then
            Dim TypeClientLN As Type
            Dim ClientLN As Object
            Dim DeepClonedObj As Cloner
            ' The type name comes from SCLType's namespace: for a namespace "A.B" it is
            ' "A.B.tClientLN". Passing True makes GetType throw if that type is absent from the
            ' assembly.
            TypeClientLN = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tClientLN", True)
            SCLRCB.RptEnabled.ClientLN = Array.CreateInstance(TypeClientLN, 1)
            ClientLN = Activator.CreateInstance(TypeClientLN)
            DeepClonedObj = New Cloner
            SCLRCB.RptEnabled.ClientLN(SCLRCB.RptEnabled.ClientLN(0)) = DeepClonedObj.Create_copy(ClientLN)
        End If
        If SCLRCB.RptEnabled.ClientLN IsNot Nothing Then
            If SCLRCB.RptEnabled.ClientLN(0) IsNot Nothing Then
                Dim RptClientAddress As MCLLib.cReport_ClientLN
                If MCLRCB.RptEnabled_ed2.ReportClients.Count > 0 Then
                    RptClientAddress = MCLRCB.RptEnabled_ed2.ReportClients(0)
                    SCLRCB.RptEnabled.ClientLN(0).IedName = RptClientAddress.IEDName
                    ' An empty or missing access point reference is stored as Nothing, not as an
                    ' empty string.
                    If String.IsNullOrEmpty(RptClientAddress.APRef) Then
                        SCLRCB.RptEnabled.ClientLN(0).ApRef = Nothing
                    Else
                        SCLRCB.RptEnabled.ClientLN(0).ApRef = RptClientAddress.APRef
                    End If
                    ' The logical node address fields and description are copied one-to-one from
                    ' the first MCL client.
                    SCLRCB.RptEnabled.ClientLN(0).LdInst = RptClientAddress.LD_inst
                    SCLRCB.RptEnabled.ClientLN(0).Prefix = RptClientAddress.LN_prefix
                    SCLRCB.RptEnabled.ClientLN(0).LnClass = RptClientAddress.LN_class
                    SCLRCB.RptEnabled.ClientLN(0).LnInst = RptClientAddress.LN_inst
                    SCLRCB.RptEnabled.ClientLN(0).Desc = RptClientAddress.Description
                    RptClientAddress = Nothing
                Else
                    ' With no MCL clients, the ClientLN array is cut to length zero and the
                    ' existing entry is dropped.
                    Array.Resize(SCLRCB.RptEnabled.ClientLN, 0)
                End If
            End If
        End If

    End Sub
#End Region

#End Region
#End Region
End Class

End Namespace
