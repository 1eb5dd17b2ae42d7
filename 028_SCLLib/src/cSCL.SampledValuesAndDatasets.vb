' Reads sampled-value, report-client, network-address and dataset details out of the loaded SCL
' document and copies them into the project's definition objects. Every query is built as a
' string, passed through AppendNamespace and run against the class's shared m_Navigator with
' m_NamepaceManager, so the document and namespace manager must be set up before any method here
' is called. UpdateSMVBlocksFromSCL and UpdateMUDefinitionsFromSCL both reduce the SMV definitions
' to the first entry per non-empty IED name and number IEDs by their position in that list. The
' two report-client readers resolve each client's address through GetIPDetails first and fall back
' to Private elements of the report only when that lookup fails. The dataset builders return new
' cDataSet_definition objects holding one cPath per FCDA.
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms
Imports ICSharpCode
Imports SCLLib.cRegExpressions

Partial Public Class cSCL
#Region "Attributes"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Filters Private nodes down to those whose text has the shape of four colon-separated fields,
    ''' returning the matching navigators in iterator order.
    ''' </summary>
    Public Function SelectMUElementsFromPrivates(ByRef PrivatesList As XPathNodeIterator) As List(Of XPathNavigator)
        ' Holds the matches; the caller gets an empty list rather than Nothing when no node
        ' qualifies.
        Dim EmptyList As New List(Of XPathNavigator)

        For Each privateNode As XPathNavigator In PrivatesList
            ' A value such as "a:b:c:d" splits into four pieces; any other piece count drops the
            ' node before the field checks run.
            Dim privatesplit() As String = privateNode.Value.Split(":")
            If privatesplit.Length = 4 Then
                ' Only the first three pieces are tested: IsMacAddress on the first, IsWholeNumber
                ' on the second and third; the fourth is accepted as is.
                If (IsMacAddress(privatesplit(0)) AndAlso IsWholeNumber(privatesplit(1)) AndAlso IsWholeNumber(privatesplit(2))) Then
                    EmptyList.Add(privateNode)
                End If
            End If
        Next

        Return EmptyList
    End Function

    ''' <summary>
    ''' Updates the whole sampled value control block definitions from the SCD file
    ''' </summary>
    ''' <param name="SMVDefinitions"></param>
    ''' <remarks></remarks>
    Public Sub UpdateSMVBlocksFromSCL(ByRef SMVDefinitions() As cSMV_definition)
        ' if the sampled value control block matches with a source CBName, replace the address
        Dim distinctSMVList As List(Of cSMV_definition) = SMVDefinitions.GroupBy(Function(x) x.IedName) _
                                                                        .Select(Function(grp) grp.First()) _
                                                                        .Where(Function(x) Not String.IsNullOrEmpty(x.IedName)).ToList()

        ' Walks every definition, not just the distinct ones; distinctSMVList only supplies the
        ' IED number written at index 3.
        For Each SMV As cSMV_definition In SMVDefinitions
            ' A definition missing its IED name, LD instance or source control block name is left
            ' untouched.
            If (Not String.IsNullOrEmpty(SMV.IedName) AndAlso Not String.IsNullOrEmpty(SMV.LdInst) AndAlso Not String.IsNullOrEmpty(SMV.SrcCBName)) Then
                ' Finds the SampledValueControl in LN0 of the named LDevice; any AccessPoint of
                ' the IED may contain it.
                Dim smvNode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & SMV.IedName & """]
                                /AccessPoint/Server/LDevice[@inst=""" & SMV.LdInst & """]/LN0
                                /SampledValueControl[@name=""" & SMV.SrcCBName & """]"),
                                                            m_NamepaceManager)
                ' When the control block is absent, none of the index 3, 4 or 11 values change for
                ' this definition.
                If Not smvNode Is Nothing Then
                    ' 1-based position of the distinct entry that IsSameAs matches: for IedNames
                    ' A, A, B the distinct list is [first A, first B], so a match on the B entry
                    ' gives "2". With no match FirstOrDefault yields Nothing, IndexOf returns -1
                    ' and the value becomes "0".
                    Dim DSD_index As String = (distinctSMVList.IndexOf((From cond As cSMV_definition In distinctSMVList Where cond.IsSameAs(SMV)).FirstOrDefault) + 1).ToString

                    If Not String.IsNullOrEmpty(DSD_index) Then
                        SMV.ChangeIntAddrValueAtIndex(3, DSD_index)
                    End If

                    ' The datSet attribute names a DataSet held in the same LN0 as the control
                    ' block.
                    Dim DatSetString As String = smvNode.GetAttribute("datSet", "")
                    If Not String.IsNullOrEmpty(DatSetString) Then
                        ' Selects that DataSet's FCDA children in document order, which is the
                        ' order the counter below numbers them.
                        Dim DataSetNodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & SMV.IedName & """]
                                /AccessPoint/Server/LDevice[@inst=""" & SMV.LdInst & """]/LN0
                                /DataSet[@name=""" & DatSetString & """]
                                /FCDA"),
                                m_NamepaceManager)
                        If Not DataSetNodes Is Nothing Then
                            ' 1-based, and advanced for every FCDA whether or not it matches, so
                            ' it always equals the FCDA's position in the DataSet.
                            Dim fcdaCounter As Integer = 1
                            For Each fcdaNode As XPathNavigator In DataSetNodes
                                Dim nodeLdInst As String = fcdaNode.GetAttribute("ldInst", "")
                                Dim nodeLnClass As String = fcdaNode.GetAttribute("lnClass", "")
                                Dim nodeLnInst As String = fcdaNode.GetAttribute("lnInst", "")
                                Dim nodeDoName As String = fcdaNode.GetAttribute("doName", "")
                                Dim nodeDaName As String = fcdaNode.GetAttribute("daName", "")
                                ' All five attributes must match exactly; fc and prefix are not
                                ' compared. If the third FCDA matches, index 4 becomes "3"; if
                                ' several match, the last one's position remains because later
                                ' calls overwrite earlier ones.
                                If nodeLdInst = SMV.LdInst AndAlso nodeLnClass = SMV.LnClass AndAlso nodeLnInst = SMV.LnInst AndAlso nodeDoName = SMV.DoName AndAlso nodeDaName = SMV.DaName Then
                                    SMV.ChangeIntAddrValueAtIndex(4, fcdaCounter.ToString)
                                End If
                                fcdaCounter = fcdaCounter + 1
                            Next
                        End If
                    End If

                    ' Written whenever the control block was found, even if it has no datSet or no
                    ' FCDA matched.
                    SMV.ChangeIntAddrValueAtIndex(11, "1")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads and updates all information related to the MU from the /SCL/Communication/SubNetwork/ConnectedAP section
    ''' </summary>
    ''' <param name="MUDefinitions"></param>
    ''' <remarks></remarks>
    Public Sub UpdateMUDefinitionsFromSCL(ByRef MUDefinitions() As cMU_definition, ByRef SMVDefinitions() As cSMV_definition)
        ' Attention: the SMVDefinitions dataset (coming from the SCD file) comes from the Communication/SubNetwork structure
        ' This information is read and first stored, at the SMV definition generation stage, in the Private section
        ' This private section also holds the variable name to be copied into the CID file
        ' This stage LITERARILY COMES RETROACTIVELY to fill in the Communication/SubNetwork stage for each MU

        ' we shave off the None names from the previous customizations of the IID files
        Dim distinctSMVList As List(Of cSMV_definition) = SMVDefinitions.GroupBy(Function(x) x.IedName) _
                                                                        .Select(Function(grp) grp.First()) _
                                                                        .Where(Function(x) Not String.IsNullOrEmpty(x.IedName)).ToList()

        ' Indexes MUDefinitions in step with distinctSMVList, so MUDefinitions must have at least
        ' as many elements as there are distinct IED names or the indexing throws.
        Dim muListCounter As UInt32 = 0
        ' Only the first definition per IED is used, so its LdInst and SrcCBName decide which
        ' control block and address are read for that MU.
        For Each smv As cSMV_definition In distinctSMVList
            ' retrieves from the SAMPLED_VALUES section to get
            If Not String.IsNullOrEmpty(smv.IedName) AndAlso Not String.IsNullOrEmpty(smv.LdInst) AndAlso Not String.IsNullOrEmpty(smv.SrcCBName) Then
                ' Type and the SMV identifier are set before any document lookup, so they are
                ' written even when the lookups below find nothing.
                MUDefinitions(muListCounter).Type = smv.IedName
                MUDefinitions(muListCounter).ChangeSMVIdentifier(smv.LdInst, smv.SrcCBName)
                Dim smvnode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & smv.IedName & """]
                                /AccessPoint/Server/LDevice[@inst=""" & smv.LdInst & """]/LN0
                                /SampledValueControl[@name=""" & smv.SrcCBName & """]"),
                                            m_NamepaceManager)
                If Not smvnode Is Nothing Then
                    ' ancestor-or-self returns nodes from the root down; the loop stops at the
                    ' AccessPoint, whose name is needed to pick the right ConnectedAP.
                    Dim SMVAncestorList As XPathNodeIterator = smvnode.Select("ancestor-or-self::*")
                    Dim APNode As XPathNavigator = Nothing

                    If Not SMVAncestorList Is Nothing Then
                        For Each SMVAncestor As XPathNavigator In SMVAncestorList
                            If SMVAncestor.LocalName = "AccessPoint" Then
                                APNode = SMVAncestor
                                Exit For
                            End If
                        Next
                    End If

                    If Not APNode Is Nothing Then
                        ' The ConnectedAP must match both the IED name and the AccessPoint name,
                        ' and inside it the SMV entry must match ldInst and cbName before its
                        ' Address is read.
                        Dim SMVConnectedAPNode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork
                                /ConnectedAP[@iedName=""" & smv.IedName & """ and @apName=""" & APNode.GetAttribute("name", "") & """]
                                /SMV[@ldInst=""" & smv.LdInst & """ and @cbName=""" & smv.SrcCBName & """]
                                /Address"),
                                m_NamepaceManager)
                        If Not SMVConnectedAPNode Is Nothing Then
                            ' Takes the element children of Address, which are expected to be P
                            ' elements carrying a type attribute.
                            Dim Addr_children As XPathNodeIterator = SMVConnectedAPNode.SelectChildren(XPathNodeType.Element)
                            If Not Addr_children Is Nothing Then
                                If Addr_children.Count > 0 Then
                                    Dim Addr_MAC_Address As String = String.Empty
                                    Dim Addr_APPID_Address As String = String.Empty

                                    ' Non-P children are ignored; if a type occurs more than once,
                                    ' the last value read wins.
                                    For Each AddrNode As XPathNavigator In Addr_children
                                        If AddrNode.LocalName = "P" Then
                                            If AddrNode.GetAttribute("type", "") = "MAC-Address" Then
                                                Addr_MAC_Address = AddrNode.Value
                                            End If
                                            If AddrNode.GetAttribute("type", "") = "APPID" Then
                                                Addr_APPID_Address = AddrNode.Value
                                            End If
                                        End If
                                    Next

                                    ' Empty values are skipped so an existing MAC address or APPID
                                    ' on the MU is not cleared.
                                    If Not String.IsNullOrEmpty(Addr_MAC_Address) Then
                                        MUDefinitions(muListCounter).ChangeMACAddress(Addr_MAC_Address)
                                    End If
                                    If Not String.IsNullOrEmpty(Addr_APPID_Address) Then
                                        MUDefinitions(muListCounter).ChangeAppId(Addr_APPID_Address)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Incremented outside the If so that a skipped entry still consumes its MUDefinitions
            ' slot and later entries stay aligned with their IEDs.
            muListCounter = muListCounter + 1
        Next
    End Sub

    ''' <summary>
    ''' Retrieves the client information from the Reation Devices project using the full access version (ie: Second level password entered correctly)
    ''' </summary>
    ''' <param name="Report"></param>
    ''' <param name="RCB"></param>
    ''' <remarks>if bSingleClient is set, then ReportClients(0) will contain the information available from the private element</remarks>
    Private Sub GetReportClientDetailsPx40(ByVal Report As XPathNavigator, ByRef RCB As cRCB_definition)
        ' Does nothing when either the report node or the RCB is Nothing.
        If Not (Report Is Nothing Or RCB Is Nothing) Then
            Dim ClientLNSelect As XPathNodeIterator = Report.Select(AppendNamespace("./RptEnabled/ClientLN"), m_NamepaceManager)
            Dim nClientCount As UInt16
            nClientCount = ClientLNSelect.Count
            ' ReportClients is resized only when at least one ClientLN exists; with none, the
            ' array keeps whatever it held before.
            If nClientCount > 0 Then Array.Resize(RCB.RptEnabled.ReportClients, nClientCount)

            ' 1-based: it selects the array slot as nClientCounter - 1 and forms the numeric
            ' suffix of the numbered Private types.
            Dim nClientCounter As UInt16 = 1

            ' The unnumbered Private marks single-client mode; when it exists, the numbered
            ' per-client Privates below are never consulted.
            Dim RCBClientIPNode As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP of Reserved Client""]"), m_NamepaceManager)
            Dim RCBClientIPDetails As New cIPAddress
            ' Becomes True as soon as any one client resolves through the Communication section,
            ' which suppresses the single-client fallback after the loop.
            Dim FoundIPInCommunication As Boolean = False

            For Each ClientNode As XPathNavigator In ClientLNSelect
                RCB.RptEnabled.ReportClients(nClientCounter - 1) = New cReportClientLN
                With RCB.RptEnabled.ReportClients(nClientCounter - 1)
                    .IEDName = ClientNode.GetAttribute("iedName", "")
                    .APRef = ClientNode.GetAttribute("apRef", "")
                    .LD_inst = ClientNode.GetAttribute("ldInst", "")
                    .LN_class = ClientNode.GetAttribute("lnClass", "")
                    .LN_prefix = ClientNode.GetAttribute("prefix", "")
                    .LN_inst = ClientNode.GetAttribute("lnInst", "")
                    .Description = ClientNode.GetAttribute("desc", "")
                    ' Extract the IP Address of the client
                    If GetIPDetails(.IEDName, .APRef, RCBClientIPDetails) Then
                        RCB.RptEnabled.ReportClients(nClientCounter - 1).Address = RCBClientIPDetails
                        FoundIPInCommunication = True
                    Else
                        If (RCBClientIPNode Is Nothing) Then
                            ' For the second ClientLN the type looked up is "IP of Reserved
                            ' Client.2"; the suffix follows the ClientLN's position, not any
                            ' attribute.
                            Dim SingleClientNode As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""" & "IP of Reserved Client" & "." & nClientCounter.ToString & """]"), m_NamepaceManager)
                            If Not SingleClientNode Is Nothing Then
                                RCB.RptEnabled.ReportClients(nClientCounter - 1).Address.IPAddress = cIPAddress.ParseAddress(SingleClientNode.Value)

                                ' Subnet and gateway are read only when the numbered IP Private
                                ' was found, and each is optional on its own.
                                SingleClientNode = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""" & "IP-SUBNET of Reserved Client" & "." & nClientCounter.ToString & """]"), m_NamepaceManager)
                                If Not SingleClientNode Is Nothing Then
                                    RCB.RptEnabled.ReportClients(nClientCounter - 1).Address.SubNetMask = cIPAddress.ParseAddress(SingleClientNode.Value)
                                End If

                                SingleClientNode = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""" & "IP-GATEWAY of Reserved Client" & "." & nClientCounter.ToString & """]"), m_NamepaceManager)
                                If Not SingleClientNode Is Nothing Then
                                    RCB.RptEnabled.ReportClients(nClientCounter - 1).Address.Gateway = cIPAddress.ParseAddress(SingleClientNode.Value)
                                End If
                            End If
                        End If
                    End If
                End With
                nClientCounter = nClientCounter + 1
            Next
            ' The single-client flag is set from the Private's presence alone, whatever the loop
            ' resolved.
            If Not RCBClientIPNode Is Nothing Then
                RCB.bSingleClient = True
                ' The fallback applies only when no client resolved through Communication, and
                ' then only to the first client.
                If FoundIPInCommunication = False Then
                    ' We have to extract the IP of the first client manually
                    If (RCB.RptEnabled.ReportClients.Length > 0) Then RCB.RptEnabled.ReportClients(0).Address.IPAddress = cIPAddress.ParseAddress(RCBClientIPNode.Value)

                    ' The same variable is reused; the subnet and gateway Privates are looked up
                    ' independently, so either may be missing.
                    RCBClientIPNode = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP-SUBNET of Reserved Client""]"), m_NamepaceManager)
                    If Not RCBClientIPNode Is Nothing Then
                        If (RCB.RptEnabled.ReportClients.Length > 0) Then RCB.RptEnabled.ReportClients(0).Address.SubNetMask = cIPAddress.ParseAddress(RCBClientIPNode.Value)
                    End If
                    RCBClientIPNode = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP-GATEWAY of Reserved Client""]"), m_NamepaceManager)
                    If Not RCBClientIPNode Is Nothing Then
                        If (RCB.RptEnabled.ReportClients.Length > 0) Then RCB.RptEnabled.ReportClients(0).Address.Gateway = cIPAddress.ParseAddress(RCBClientIPNode.Value)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the client information from the Reation Devices project using the restricted access version (ie: No password or Second level password not entered)
    ''' </summary>
    ''' <param name="Report"></param>
    ''' <param name="RCB"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetReportClientDetailsPx30(ByVal Report As XPathNavigator, ByRef RCB As cRCB_definition) As Boolean
        ' Returns False when an argument is Nothing or there are no ClientLN entries, and True
        ' otherwise, whether or not any address was found.
        GetReportClientDetailsPx30 = False
        If Not (Report Is Nothing Or RCB Is Nothing) Then
            Dim ClientLNSelect As XPathNodeIterator = Report.Select(AppendNamespace("./RptEnabled/ClientLN"), m_NamepaceManager)
            Dim nClientCount As UInt16
            nClientCount = ClientLNSelect.Count
            If nClientCount > 0 Then
                GetReportClientDetailsPx30 = True
                ' Path to the ReservedClients container inside the Private of this type; the
                ' element steps use local-name() and are prefixed via AppendNamespace with
                ' FENNOZA_NAMESPACE_PREFIX rather than the default prefix.
                Dim ReservedClientIPXPath As String = AppendNamespace("./RptEnabled/Private[@type=""FennoZa-ReservedClientsIPDetails""]") & AppendNamespace("/*[local-name()=""ReservedClients""]", FENNOZA_NAMESPACE_PREFIX)
                Dim ReservedClientList As XPathNodeIterator = Report.Select(ReservedClientIPXPath & AppendNamespace("/*[local-name()=""ReservedClient""]", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)

                ' 0-based here, used directly as the array slot.
                Dim nClientCounter As UInt16 = 0
                ' Sized to the exact ClientLN count, replacing any earlier contents.
                Array.Resize(RCB.RptEnabled.ReportClients, nClientCount)

                ' The number of clients is given by the ClientLNSelect variable
                Dim RCBClientIPDetails As New cIPAddress
                For Each ClientNode As XPathNavigator In ClientLNSelect
                    Dim xPathNodeName As String = String.Empty
                    Dim RCBClientIPNode As XPathNavigator = Nothing

                    RCB.RptEnabled.ReportClients(nClientCounter) = New cReportClientLN
                    RCB.RptEnabled.ReportClients(nClientCounter).IEDName = ClientNode.GetAttribute("iedName", "")
                    RCB.RptEnabled.ReportClients(nClientCounter).APRef = ClientNode.GetAttribute("apRef", "")
                    RCB.RptEnabled.ReportClients(nClientCounter).LD_inst = ClientNode.GetAttribute("ldInst", "")
                    RCB.RptEnabled.ReportClients(nClientCounter).LN_class = ClientNode.GetAttribute("lnClass", "")
                    RCB.RptEnabled.ReportClients(nClientCounter).LN_prefix = ClientNode.GetAttribute("prefix", "")
                    RCB.RptEnabled.ReportClients(nClientCounter).LN_inst = ClientNode.GetAttribute("lnInst", "")
                    RCB.RptEnabled.ReportClients(nClientCounter).Description = ClientNode.GetAttribute("desc", "")

                    ' The Communication section is tried first; the Private fallback runs only
                    ' when no ConnectedAP matches.
                    If GetIPDetails(RCB.RptEnabled.ReportClients(nClientCounter).IEDName,
                                    RCB.RptEnabled.ReportClients(nClientCounter).APRef,
                                    RCBClientIPDetails) Then
                        RCB.RptEnabled.ReportClients(nClientCounter).Address = RCBClientIPDetails
                    Else
                        ' Matches the ReservedClient by iedName alone, so two ClientLNs of the
                        ' same IED receive the same address regardless of apRef.
                        xPathNodeName = ReservedClientIPXPath & AppendNamespace("/*[local-name()=""ReservedClient""]" &
                                                                                         "[@iedName=""" & RCB.RptEnabled.ReportClients(nClientCounter).IEDName & """]", FENNOZA_NAMESPACE_PREFIX)
                        RCBClientIPNode = Report.SelectSingleNode(xPathNodeName, m_NamepaceManager)
                        If Not RCBClientIPNode Is Nothing Then
                            ' IP, subnet and gateway come from three attributes of the same
                            ' ReservedClient element, each passed through cIPAddress.ParseAddress.
                            RCB.RptEnabled.ReportClients(nClientCounter).Address.IPAddress = cIPAddress.ParseAddress(RCBClientIPNode.GetAttribute("ipAddress", ""))
                            RCB.RptEnabled.ReportClients(nClientCounter).Address.SubNetMask = cIPAddress.ParseAddress(RCBClientIPNode.GetAttribute("subnetMask", ""))
                            RCB.RptEnabled.ReportClients(nClientCounter).Address.Gateway = cIPAddress.ParseAddress(RCBClientIPNode.GetAttribute("gateway", ""))
                        End If
                    End If
                    nClientCounter = nClientCounter + 1
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks up the ConnectedAP of an IED in the Communication section and copies its IP, IP-SUBNET
    ''' and IP-GATEWAY values into Address.
    ''' </summary>
    Public Function GetIPDetails(ByVal IEDName As String, ByVal APName As String, ByRef Address As cIPAddress) As Boolean
        GetIPDetails = False
        ' Address is always replaced with a new object, so on a False result the caller holds a
        ' fresh cIPAddress rather than stale values.
        Address = New cIPAddress
        Dim ClientNode As XPathNavigator
        ' With no AP name the first ConnectedAP of the IED in document order is used, whichever
        ' AccessPoint it belongs to.
        If String.IsNullOrEmpty(APName) Then
            ClientNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """]"), m_NamepaceManager)
        Else
            ClientNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        End If

        If Not ClientNode Is Nothing Then
            Dim ClientIPNode As XPathNavigator = Nothing
            ' True once the ConnectedAP exists, even if none of the three P elements is present; a
            ' missing one leaves that field at its cIPAddress default.
            GetIPDetails = True
            ClientIPNode = ClientNode.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP""]"), m_NamepaceManager)
            If Not ClientIPNode Is Nothing Then Address.IPAddress = ClientIPNode.Value
            ClientIPNode = ClientNode.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP-SUBNET""]"), m_NamepaceManager)
            If Not ClientIPNode Is Nothing Then Address.SubNetMask = ClientIPNode.Value
            ClientIPNode = ClientNode.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP-GATEWAY""]"), m_NamepaceManager)
            If Not ClientIPNode Is Nothing Then Address.Gateway = ClientIPNode.Value
        End If
    End Function

    ''' <summary>
    ''' The high versin of GOOSE datasets follow a naming convention and are located in 
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateHighPerformGooseDataset(ByVal IEDName As String, ByVal APName As String) As cDataSet_definition
        ' Stays Nothing when the Gos GGIO 2 node is not found in the System LDevice.
        CreateHighPerformGooseDataset = Nothing
        ' Builds the path to the LN with prefix Gos, class GGIO and inst 2 in the System LDevice
        ' under the AccessPoint given by GetAPConfigPath.
        Dim xpath As String = GetAPConfigPath(IEDName, APName) _
                            & "/Server/LDevice[@inst=""" & "System" & """]" _
                            & "/LN[@prefix=""" & "Gos" _
                            & """ and @lnClass=""" & "GGIO" _
                            & """ and @inst=""" & "2" _
                            & """]"
        Dim LN_GOOSE As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace(xpath), m_NamepaceManager)

        If Not LN_GOOSE Is Nothing Then
            ' reads the DO list from LN_GOOSE
            Dim lnType As String = LN_GOOSE.GetAttribute("lnType", "")

            ' Only DOs of type SPS_D declared in that LN's LNodeType are taken into the dataset.
            xpath = "./SCL/DataTypeTemplates/LNodeType[@id=""" & lnType & """]/DO[@type=""" & "SPS_D" & """]"
            Dim GOOSE_DO_list As XPathNodeIterator = m_Navigator.Select(AppendNamespace(xpath), m_NamepaceManager)

            ' reads the DataAttributeList for ST (since we can only read DPS or SPS values for the moment)
            xpath = "./SCL/DataTypeTemplates/DOType[@id=""" & "SPS_D" & """]/DA[@fc=""" & "ST" & """]"
            ' Every ST data attribute of DOType SPS_D is combined with every selected DO.
            Dim GOOSE_DA_list As XPathNodeIterator = m_Navigator.Select(AppendNamespace(xpath), m_NamepaceManager)

            If Not GOOSE_DO_list Is Nothing AndAlso Not GOOSE_DA_list Is Nothing Then
                ' set count of path variables
                Dim nGOODnSPSelementsCount As UInt32 = GOOSE_DO_list.Count * GOOSE_DA_list.Count
                Dim GOOSE_FCDA_elements(-1) As cPath
                Array.Resize(GOOSE_FCDA_elements, nGOODnSPSelementsCount)

                Dim DaNameArray(GOOSE_DA_list.Count) As String
                Dim DaNameCounter As Integer = 0
                ' Caches the DA names once, in document order, so the inner loop below can index
                ' them.
                For Each DaNameNode As XPathNavigator In GOOSE_DA_list
                    DaNameArray(DaNameCounter) = DaNameNode.GetAttribute("name", "")
                    DaNameCounter = DaNameCounter + 1
                Next
                ' Reused as the flat output index across all DO and DA pairs.
                DaNameCounter = 0
                For Each DoNameNode As XPathNavigator In GOOSE_DO_list
                    Dim CurrentDOName As String = DoNameNode.GetAttribute("name", "")
                    ' Entries come out DO-major: DO1/DA1, DO1/DA2, DO2/DA1, and so on.
                    For DANameSubCounter As Integer = 0 To GOOSE_DA_list.Count - 1
                        GOOSE_FCDA_elements(DaNameCounter) = New cPath
                        GOOSE_FCDA_elements(DaNameCounter).DOName = CurrentDOName
                        GOOSE_FCDA_elements(DaNameCounter).DAName = DaNameArray(DANameSubCounter)
                        GOOSE_FCDA_elements(DaNameCounter).LD.Inst = "System"
                        GOOSE_FCDA_elements(DaNameCounter).LN.Prefix = "Gos"
                        GOOSE_FCDA_elements(DaNameCounter).LN.lnClass = "GGIO"
                        GOOSE_FCDA_elements(DaNameCounter).LN.Inst = "2"
                        GOOSE_FCDA_elements(DaNameCounter).FC = "ST"
                        ' The high perform array needs to be expressed at least in terms of 1 (the DOName ST)
                        GOOSE_FCDA_elements(DaNameCounter).nDACount = 1
                        DaNameCounter = DaNameCounter + 1
                    Next
                Next

                ' The dataset itself sits on LLN0 of the System LDevice with empty prefix and
                ' inst, while its FCDAs point at Gos GGIO 2.
                CreateHighPerformGooseDataset = New cDataSet_definition
                CreateHighPerformGooseDataset.Name = "HighPerformGOOSE"
                CreateHighPerformGooseDataset.Description = ""

                CreateHighPerformGooseDataset.Location.LD.Inst = "System"
                CreateHighPerformGooseDataset.Location.LN.lnClass = "LLN0"
                CreateHighPerformGooseDataset.Location.LN.Prefix = ""
                CreateHighPerformGooseDataset.Location.LN.Inst = ""
                CreateHighPerformGooseDataset.FCDA_elements = GOOSE_FCDA_elements
            End If
        End If
    End Function


    ''' <summary>
    ''' Builds one cDataSet_definition per DataSet under the IED's AccessPoint, each with its
    ''' location and a cPath per FCDA.
    ''' </summary>
    Public Function Extract_Dataset_definitions(ByVal IEDName As String, ByVal APName As String) As cDataSet_definition()
        ' Starts empty, so an AccessPoint with no DataSets yields a zero-length array rather than
        ' Nothing.
        Dim DataSetDefinitions() As cDataSet_definition = New cDataSet_definition() {}

        Dim nCounter As Integer = 0
        ' The XPath union collects DataSets from both LN0 and LN in every LDevice and returns them
        ' in document order, which fixes the array order.
        Dim xDataset_list As XPathNodeIterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) _
                                                                                    & "/Server/LDevice/LN0/DataSet | " _
                                                                                    & GetAPConfigPath(IEDName, APName) _
                                                                                    & "/Server/LDevice/LN/DataSet"), m_NamepaceManager)
        Array.Resize(DataSetDefinitions, xDataset_list.Count)

        For Each xDataset_node As XPathNavigator In xDataset_list
            ' A DataSet's parent is its LN or LN0 and its grandparent the LDevice, which supply
            ' the dataset's location.
            Dim xLDevice_Node As XPathNavigator = xDataset_node.SelectSingleNode("../..", m_NamepaceManager)
            Dim xLN_Namespace As XPathNavigator = xDataset_node.SelectSingleNode("..", m_NamepaceManager)

            Dim xFCDA_List As XPathNodeIterator = xDataset_node.Select(AppendNamespace("./FCDA"), m_NamepaceManager)
            Dim nFCDA_count As Integer = 0

            DataSetDefinitions(nCounter) = New cDataSet_definition
            DataSetDefinitions(nCounter).Name = xDataset_node.GetAttribute("name", "")
            DataSetDefinitions(nCounter).Description = xDataset_node.GetAttribute("desc", "")
            DataSetDefinitions(nCounter).Location.LD.Inst = xLDevice_Node.GetAttribute("inst", "")
            DataSetDefinitions(nCounter).Location.LN.Prefix = xLN_Namespace.GetAttribute("prefix", "")
            DataSetDefinitions(nCounter).Location.LN.lnClass = xLN_Namespace.GetAttribute("lnClass", "")
            DataSetDefinitions(nCounter).Location.LN.Inst = xLN_Namespace.GetAttribute("inst", "")
            ' Overrides the bug of LLN0 containing a class attribute called LN0!!!!
            If xLN_Namespace.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(DataSetDefinitions(nCounter).Location.LN.lnClass) Then
                DataSetDefinitions(nCounter).Location.LN.lnClass = "LLN0"
            End If

            ' The FCDA array is sized up front to the FCDA count, so the counter below fills it
            ' exactly.
            Array.Resize(DataSetDefinitions(nCounter).FCDA_elements, xFCDA_List.Count)

            For Each xFCDA_node As XPathNavigator In xFCDA_List
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count) = New cPath
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).LD.Inst = xFCDA_node.GetAttribute("ldInst", "")
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).LN.Prefix = xFCDA_node.GetAttribute("prefix", "")
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).LN.lnClass = xFCDA_node.GetAttribute("lnClass", "")
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).LN.Inst = xFCDA_node.GetAttribute("lnInst", "")
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).DOName = xFCDA_node.GetAttribute("doName", "")
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).DAName = xFCDA_node.GetAttribute("daName", "")
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).FC = xFCDA_node.GetAttribute("fc", "")

                ' GetDACountInFCDA receives the cPath after all its fields are filled, since it
                ' works from that path and the IED name.
                Dim nDACount As UInt32 = GetDACountInFCDA(IEDName, DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count))
                DataSetDefinitions(nCounter).FCDA_elements(nFCDA_count).nDACount = nDACount
                nFCDA_count = nFCDA_count + 1
            Next
            ' Advances once per DataSet, keeping definitions aligned with the union's document
            ' order.
            nCounter = nCounter + 1
        Next

        Return DataSetDefinitions
    End Function

#End Region
End Class
