#Region " Imports "

Imports System.Xml
Imports System.Xml.XPath

#End Region ' Imports

Partial Public Class cSCL

#Region " Private Members "

#End Region ' Private Members

#Region " Report definitions "


    Public Function Get_ReportControlBlocks(ByVal IEDName As String, ByVal APName As String) As cRCB_definition()
        ' returns the report control blocks defined for a particular IED and Access Point
        Dim RCBs(-1) As cRCB_definition
        Dim i As Integer = 0

        ' Names are placed inside double-quoted XPath literals, so IEDName and APName must not
        ' contain a double quote. The union returns blocks from LN0 and LN together in document
        ' order.
        Dim nodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice/LN0/ReportControl" & _
                                                                      " | ./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice/LN/ReportControl"), m_NamepaceManager)


        ' The array is sized from Count before the loop. Count does not move the iterator, so the
        ' loop still visits every node and fills each slot once.
        Array.Resize(RCBs, nodes.Count)
        Dim Edition As IEC_Edition = Get_IEC_Edition()
        For Each childnav As XPathNavigator In nodes
            ' For both LN0 and LN parents, two levels up is the LDevice, which supplies the LD
            ' instance.
            Dim grpnav As XPathNavigator = childnav.SelectSingleNode("../..", m_NamepaceManager)
            Dim lnnav As XPathNavigator = childnav.SelectSingleNode("..", m_NamepaceManager)
            Dim trgopsnav As XPathNavigator = childnav.SelectSingleNode(AppendNamespace("./TrgOps"), m_NamepaceManager)
            Dim optfieldsnav As XPathNavigator = childnav.SelectSingleNode(AppendNamespace("./OptFields"), m_NamepaceManager)
            RCBs(i) = New cRCB_definition
            RCBs(i).Name = childnav.GetAttribute("name", "")
            RCBs(i).Description = childnav.GetAttribute("desc", "")
            RCBs(i).Report_id = childnav.GetAttribute("rptID", "")
            RCBs(i).Dataset = childnav.GetAttribute("datSet", "")
            ' confRev must be present and hold a non-negative integer; an absent attribute reads
            ' as an empty string, which Convert.ToUInt32 rejects with a FormatException.
            RCBs(i).ConfRev = Convert.ToUInt32(childnav.GetAttribute("confRev", ""))
            ' Only the exact lowercase text "true" sets Buffered; "1", "True" or an absent
            ' attribute give False.
            RCBs(i).Buffered = IIf(String.Equals(childnav.GetAttribute("buffered", ""), "true"), True, False)

            ' A block with confRev 1 and no dataset is reported with ConfRev 0. Any other confRev
            ' is kept as read, even when the dataset is empty.
            If RCBs(i).ConfRev = 1 And String.IsNullOrEmpty(RCBs(i).Dataset) Then
                RCBs(i).ConfRev = 0
            End If

            RCBs(i).Location.LD.Inst = grpnav.GetAttribute("inst", "")
            RCBs(i).Location.LN.Prefix = lnnav.GetAttribute("prefix", "")
            RCBs(i).Location.LN.lnClass = lnnav.GetAttribute("lnClass", "")
            RCBs(i).Location.LN.Inst = lnnav.GetAttribute("inst", "")
            ' if this is LN0 then lnclass = LLN0 if not set
            If lnnav.LocalName.Equals("LN0") Then
                If String.IsNullOrEmpty(RCBs(i).Location.LN.lnClass) Then
                    ' no class therefore LLN0
                    RCBs(i).Location.LN.lnClass = "LLN0"
                End If
            End If

            If Not trgopsnav Is Nothing Then
                ' Each trigger flag is True unless its attribute reads exactly "false", so an
                ' absent attribute counts as set. The option fields below follow the same rule.
                RCBs(i).Trigger_options.Data_change = IIf(String.Equals(trgopsnav.GetAttribute("dchg", ""), "false"), False, True)
                RCBs(i).Trigger_options.Data_update = IIf(String.Equals(trgopsnav.GetAttribute("dupd", ""), "false"), False, True)
                RCBs(i).Trigger_options.Integrity_period = IIf(String.Equals(trgopsnav.GetAttribute("period", ""), "false"), False, True)
                RCBs(i).Trigger_options.Quality_change = IIf(String.Equals(trgopsnav.GetAttribute("qchg", ""), "false"), False, True)
            End If

            If Not optfieldsnav Is Nothing Then
                RCBs(i).Option_fields.Config_revision_included = IIf(String.Equals(optfieldsnav.GetAttribute("configRef", ""), "false"), False, True)
                RCBs(i).Option_fields.DataRef_included = IIf(String.Equals(optfieldsnav.GetAttribute("dataRef", ""), "false"), False, True)
                RCBs(i).Option_fields.Dataset_included = IIf(String.Equals(optfieldsnav.GetAttribute("dataSet", ""), "false"), False, True)
                RCBs(i).Option_fields.EntryID_included = IIf(String.Equals(optfieldsnav.GetAttribute("entryID", ""), "false"), False, True)
                RCBs(i).Option_fields.Reason_code_included = IIf(String.Equals(optfieldsnav.GetAttribute("reasonCode", ""), "false"), False, True)
                RCBs(i).Option_fields.Seq_num_included = IIf(String.Equals(optfieldsnav.GetAttribute("seqNum", ""), "false"), False, True)
                RCBs(i).Option_fields.Timestamp_included = IIf(String.Equals(optfieldsnav.GetAttribute("timeStamp", ""), "false"), False, True)

            End If
            ' oriName and RptEnabled are read only for files not marked Edition 1. In an Edition 1
            ' file they are ignored even when present.
            If Not (Edition = IEC_Edition.Edition_1) Then
                ' report enabled
                Dim oriname As XPathNavigator = childnav.SelectSingleNode(AppendNamespace("./Private[@type=""oriName""]"), m_NamepaceManager)
                If Not (oriname Is Nothing) Then
                    RCBs(i).OriName = oriname.Value
                End If
                Dim RptEnabled As XPathNavigator = childnav.SelectSingleNode(AppendNamespace("./RptEnabled"), m_NamepaceManager)
                If Not (RptEnabled Is Nothing) Then
                    RCBs(i).RptEnabled.IsDefined = True
                    'if no max default is to 1 if it is not defined
                    Dim sMax As String = RptEnabled.GetAttribute("max", "")
                    ' An RptEnabled without max allows one client.
                    If String.IsNullOrEmpty(sMax) Then
                        sMax = "1"
                    End If
                    RCBs(i).RptEnabled.Max = Convert.ToUInt32(sMax)
                    ' A FennoZa-ReservedClientsIPDetails Private under RptEnabled selects the PX30
                    ' reader; without it the PX40 reader runs. The PX30 return value is not used
                    ' here.
                    Dim privateReportClientDetails As XPathNavigator = RptEnabled.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-ReservedClientsIPDetails""]"), m_NamepaceManager)
                    If (Not (privateReportClientDetails Is Nothing)) Then
                        GetReportClientDetailsPx30(childnav, RCBs(i))
                    Else
                        GetReportClientDetailsPx40(childnav, RCBs(i))
                    End If
                End If

            End If


            ' i advances once per node, so each array slot matches the iterator's order.
            i += 1
        Next


        Return (RCBs)
    End Function



    ' returns the sampled measured definitions in the Dataset given


    ''' <summary>
    ''' Get the SMV (sampled value streams defiend in the Logical node 0 input 
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks>Get the SMV defiend in the Logical node 0 input 
    ''' It searchs under the Logical nodes 0 inputs extrefs nodes seeking the
    ''' serviceties set to  "SMV"</remarks>
    Public Function Get_SMVBlocks(ByVal IEDName As String, ByVal APName As String) As cSMV_definition()
        Dim SMVs(-1) As cSMV_definition
        Dim i As Integer = 0

        ' Only ExtRef entries whose serviceType is exactly "SMV", under LN0 Inputs, are returned;
        ' inputs of other LNs are not searched.
        Dim nodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName &
                                                                       """]/AccessPoint[@name=""" & APName &
                                                                       """]/Server/LDevice/LN0/Inputs/" &
                                                                       "ExtRef[@serviceType=""SMV""]"), m_NamepaceManager)
        Array.Resize(SMVs, nodes.Count)
        Dim Edition As IEC_Edition = Get_IEC_Edition()
        For Each childnav As XPathNavigator In nodes

            SMVs(i) = New cSMV_definition
            SMVs(i).IntAddr = childnav.GetAttribute("intAddr", "")
            SMVs(i).ServiceType = childnav.GetAttribute("serviceType", "")
            SMVs(i).Desc = childnav.GetAttribute("desc", "")
            i += 1
        Next
        Return (SMVs)


    End Function

    ''' <summary>
    ''' Get the MU defiend in the Logical node 0 input (SCL Inputs/Private)
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks>Get the MU defiend in the Logical node 0 input
    ''' It searchs under the Logical node 0 inputs private nodes seeking them</remarks>
    Public Function Get_MUDefinitions(ByVal IEDName As String, ByVal APName As String) As cMU_definition()
        Dim MUs(-1) As cMU_definition

        Dim i As Integer = 0

        ' Every Private under LN0 Inputs is returned, whatever its type.
        Dim nodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName &
                                                                       """]/AccessPoint[@name=""" & APName &
                                                                       """]/Server/LDevice/LN0/Inputs/" &
                                                                       "Private"), m_NamepaceManager)
        Array.Resize(MUs, nodes.Count)
        Dim Edition As IEC_Edition = Get_IEC_Edition()
        For Each childnav As XPathNavigator In nodes

            MUs(i) = New cMU_definition
            MUs(i).Type = childnav.GetAttribute("type", "")
            ' Value is the concatenated text of the Private element and all its descendants.
            MUs(i).Value = childnav.Value

            i += 1
        Next
        Return (MUs)


    End Function

    ''' <summary>
    ''' Get the Report control block details(RptEnabled/ClientLN nodes) from an IED (PX40) 
    ''' </summary>
    ''' <param name="Report"></param>
    ''' <param name="RCB"></param>
    ''' <remarks>This procedure gets the report control block details(RptEnabled/ClientLN nodes) 
    ''' from an IED (PX40 style ) into the given RCB definition</remarks>
    Private Sub GetReportClientDetailsPx40(ByVal Report As XPathNavigator, ByRef RCB As cRCB_definition)
        If Report Is Nothing Or RCB Is Nothing Then
            Exit Sub
        End If
        ' We have found a cRCB_definition so let a look at the <Enabled> client details information
        Dim Enabledclientslnnodes As XPathNodeIterator = Report.Select(AppendNamespace("./RptEnabled/ClientLN"), m_NamepaceManager)
        ' More than 65535 ClientLN entries overflow the UShort conversion.
        Dim nClientslnCount As UShort = Enabledclientslnnodes.Count
        ' With no ClientLN entries the array is not resized and the loop runs zero times.
        If nClientslnCount > 0 Then
            Array.Resize(RCB.RptEnabled.ReportClients, nClientslnCount)
        End If
        ' The counter is 1-based because the numbered Private types run "IP of Reserved Client.1",
        ' ".2" and so on. The client slot is i - 1: for the third ClientLN, i is 3, the slot is 2
        ' and the lookup type ends in ".3".
        Dim i As UShort = 1
        Dim ReportIPAddress As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP of Reserved Client""]"), m_NamepaceManager)
        ' One instance is shared across the loop, but GetIPDetails replaces its ByRef argument
        ' with a new cIPAddress on every call. Each client that takes the result therefore keeps
        ' its own object, not one shared with the other clients.
        Dim IPAddress As New cIPAddress
        Dim bGotIpFromNominatedIED As Boolean = False
        For Each enabledlnRef As XPathNavigator In Enabledclientslnnodes
            RCB.RptEnabled.ReportClients(i - 1) = New cReportClientLN
            With (RCB.RptEnabled.ReportClients(i - 1))
                .IEDName = enabledlnRef.GetAttribute("iedName", "")
                .APRef = enabledlnRef.GetAttribute("apRef", "")
                .LD_inst = enabledlnRef.GetAttribute("ldInst", "")
                .LN_class = enabledlnRef.GetAttribute("lnClass", "")
                .LN_prefix = enabledlnRef.GetAttribute("prefix", "")
                .LN_inst = enabledlnRef.GetAttribute("lnInst", "")
                .Description = enabledlnRef.GetAttribute("desc", "")
                ' Addresses come from the client IED's ConnectedAP first, then from the numbered
                ' Private entries. The numbered entries are read only when no unnumbered "IP of
                ' Reserved Client" entry exists.
                If Me.GetIPDetails(.IEDName, .APRef, IPAddress) Then
                    ' if we get it from that ied Ok
                    RCB.RptEnabled.ReportClients(i - 1).Address = IPAddress
                    bGotIpFromNominatedIED = True
                ElseIf ReportIPAddress Is Nothing Then
                    Dim ReportIPAddressC As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP of Reserved Client." & i.ToString & """]"), m_NamepaceManager)
                    If Not (ReportIPAddressC Is Nothing) Then
                        RCB.RptEnabled.ReportClients(i - 1).Address.IPAddress = cIPAddress.ParseAddress(ReportIPAddressC.Value)
                        Dim ReportIPSubnetC As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP-SUBNET of Reserved Client." & i.ToString & """]"), m_NamepaceManager)
                        If Not (ReportIPSubnetC Is Nothing) Then
                            RCB.RptEnabled.ReportClients(i - 1).Address.SubNetMask = cIPAddress.ParseAddress(ReportIPSubnetC.Value)
                        End If
                        Dim ReportIPGatewayC As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP-GATEWAY of Reserved Client." & i.ToString & """]"), m_NamepaceManager)
                        If Not (ReportIPGatewayC Is Nothing) Then
                            RCB.RptEnabled.ReportClients(i - 1).Address.Gateway = cIPAddress.ParseAddress(ReportIPGatewayC.Value)
                        End If

                    End If

                End If
            End With
            i += 1
        Next
        ' This is the special case stuff of just the main field containing all the addresses CAP200
        If ReportIPAddress Is Nothing Then
            Exit Sub
        End If
        ' set the single client to true
        RCB.bSingleClient = True
        If bGotIpFromNominatedIED Then
            Exit Sub
        End If
        ' Gets the IP address if there is a client to hold it
        If RCB.RptEnabled.ReportClients.Length <> 0 Then
            ' Only the first client receives the unnumbered address, subnet and gateway; the other
            ' clients stay as the loop left them.
            RCB.RptEnabled.ReportClients(0).Address.IPAddress = cIPAddress.ParseAddress(ReportIPAddress.Value)
        End If

        ' now load the subnet and gateway if there are any

        Dim ReportIPSubnet As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP-SUBNET of Reserved Client""]"), m_NamepaceManager)
        If Not (ReportIPSubnet Is Nothing) AndAlso RCB.RptEnabled.ReportClients.Length <> 0 Then
            RCB.RptEnabled.ReportClients(0).Address.SubNetMask = cIPAddress.ParseAddress(ReportIPSubnet.Value)
        End If

        Dim ReportIPGateway As XPathNavigator = Report.SelectSingleNode(AppendNamespace("./RptEnabled/Private[@type=""IP-GATEWAY of Reserved Client""]"), m_NamepaceManager)
        If Not (ReportIPGateway Is Nothing) AndAlso RCB.RptEnabled.ReportClients.Length <> 0 Then
            RCB.RptEnabled.ReportClients(0).Address.Gateway = cIPAddress.ParseAddress(ReportIPGateway.Value)
        End If

    End Sub
    ''' <summary>
    ''' Get the Report control block details(RptEnabled/ClientLN nodes) from an IED (PX30) 
    ''' </summary>
    ''' <param name="Report"></param>
    ''' <param name="RCB"></param>
    ''' <remarks> This procedure gets the report control block details(RptEnabled/ClientLN nodes)
    ''' from an IED (PX30 style ) into the given RCB definition.The previous version of this code was
    '''     'This is the special case stuff of just the main field containing all the addresses CAP200
    '''    does not deal with address changes in the CAP200 field</remarks>
    Private Function GetReportClientDetailsPx30(Report As XPathNavigator, ByRef RCB As cRCB_definition) As Boolean

        GetReportClientDetailsPx30 = False

        If Report Is Nothing Or RCB Is Nothing Then
            Exit Function
        End If
        ' We have a report block so let find the <RptEnabled> stuff for the following
        ' PX30 FILES
        '               <ClientLN iedName="LOCALUSER" apRef="FASTIED1" ldInst="LD0" lnClass="LLN0"/>
        '               <Private type="FennoZa-ReservedClientsIPDetails">

        'Get All the Client LN's referenced

        Dim EnabledclientslnNodes As XPathNodeIterator = Report.Select(AppendNamespace("./RptEnabled/ClientLN"), m_NamepaceManager)
        Dim nClientslnCount As UShort = EnabledclientslnNodes.Count
        ' With no ClientLN entries the function returns False and ReportClients is not touched.
        If nClientslnCount <= 0 Then
            ' their are no client references

            Exit Function
        End If
        ' From here on the result is True, whether or not any client finds an address.
        GetReportClientDetailsPx30 = True ' we have ready entries to get data from

        Dim EnabledclientIPNodes As XPathNodeIterator = Report.Select(AppendNamespace("./RptEnabled/Private[@type=""FennoZa-ReservedClientsIPDetails""]") &
                                                           AppendNamespace("/*[local-name()=""ReservedClients""]", FENNOZA_NAMESPACE_PREFIX) &
                                                           AppendNamespace("/*[local-name()=""ReservedClient""]", FENNOZA_NAMESPACE_PREFIX),
                                                           m_NamepaceManager)

        ' Slots here are 0-based, unlike the 1-based counter in the PX40 reader.
        Dim i As UShort = 0


        ' This is the special PX30 case of a list in the <RptEnabled> with lots of addresses
        ' in it. We need to match the iedName, ldinst, apRef and pass the address
        ' to the correct place in the report structure
        ' This is the special case stuff of just the main field containing all the addresses CAP200
        Array.Resize(RCB.RptEnabled.ReportClients, nClientslnCount)
        Dim IPAddress As New cIPAddress
        For Each enabledlnRef As XPathNavigator In EnabledclientslnNodes
            Dim strxpath As String = String.Empty
            RCB.RptEnabled.ReportClients(i) = New cReportClientLN
            With (RCB.RptEnabled.ReportClients(i))
                .IEDName = enabledlnRef.GetAttribute("iedName", "")
                .APRef = enabledlnRef.GetAttribute("apRef", "")
                .LD_inst = enabledlnRef.GetAttribute("ldInst", "")
                .LN_class = enabledlnRef.GetAttribute("lnClass", "")
                .LN_prefix = enabledlnRef.GetAttribute("prefix", "")
                .LN_inst = enabledlnRef.GetAttribute("lnInst", "")
                .Description = enabledlnRef.GetAttribute("desc", "")
                ' find the CLientLN address from the Connected AP section
                If Me.GetIPDetails(.IEDName, .APRef, IPAddress) Then
                    ' if we get it from that ied Ok
                    RCB.RptEnabled.ReportClients(i).Address = IPAddress
                Else
                    ' A ReservedClient is matched on iedName alone and the first match wins, so
                    ' two ClientLN entries with the same iedName get the same address.
                    ' local-name() lets the FennoZa elements match regardless of their namespace.
                    strxpath = AppendNamespace("./RptEnabled/Private[@type=""FennoZa-ReservedClientsIPDetails""]") &
                                                     AppendNamespace("/*[local-name()=""ReservedClients""]", FENNOZA_NAMESPACE_PREFIX) &
                                                     AppendNamespace("/*[local-name()=""ReservedClient""][@iedName=""" & RCB.RptEnabled.ReportClients(i).IEDName & """]", FENNOZA_NAMESPACE_PREFIX)
                    ' as of 'FennoZa-ReservedClientsIPDetails" then this is from a picture dated 20011208

                    Dim ReservedClientNav As XPathNavigator = Report.SelectSingleNode(strxpath, m_NamepaceManager)
                    If Not (ReservedClientNav Is Nothing) Then
                        ' All three attributes are parsed even when absent; an absent one passes
                        ' an empty string to ParseAddress.
                        RCB.RptEnabled.ReportClients(i).Address.IPAddress = cIPAddress.ParseAddress(ReservedClientNav.GetAttribute("ipAddress", ""))
                        RCB.RptEnabled.ReportClients(i).Address.SubNetMask = cIPAddress.ParseAddress(ReservedClientNav.GetAttribute("subnetMask", ""))
                        RCB.RptEnabled.ReportClients(i).Address.Gateway = cIPAddress.ParseAddress(ReservedClientNav.GetAttribute("gateway", ""))
                    End If

                End If

            End With
            i += 1
        Next

    End Function
    ''' <summary>
    ''' Get the address details of ConnectedAP for a given IEDName and optionally APName
    ''' </summary>
    ''' <param name="IEDName">IEDName of the required connected AP address details</param>
    ''' <param name="APName">APName of the connected AP. This is optional</param>
    ''' <param name="Address">The returned Address (IPAddress, SubNetMask and the Gateway)</param>
    ''' <returns>Boolean result</returns>
    ''' <remarks></remarks>
    Public Function GetIPDetails(ByVal IEDName As String, ByVal APName As String, ByRef Address As cIPAddress) As Boolean

        Dim bFound As Object = False ' Indicate that the IED was found

        ' The caller's object is always replaced, so on a miss the caller gets an empty
        ' cIPAddress, never the value it passed in.
        Address = New cIPAddress

        Dim ConnectedAP As XPathNavigator
        ' Without an access point name, the first ConnectedAP for the IED in document order is
        ' taken, across all subnetworks.
        If String.IsNullOrEmpty(APName) Then

            ConnectedAP = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/" &
                                                                       "ConnectedAP[@iedName=""" & IEDName & """]"), m_NamepaceManager)
        Else
            ConnectedAP = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/" &
                                                                       "ConnectedAP[@iedName=""" & IEDName & """" &
                                                                       " and @apName=""" & APName & """]"), m_NamepaceManager)
        End If

        ' True only means the ConnectedAP exists; it stays True when none of the IP, IP-SUBNET or
        ' IP-GATEWAY parameters are present.
        If Not (ConnectedAP Is Nothing) Then

            bFound = True ' Indicate that the IED was found
            Dim IPAddress As XPathNavigator = ConnectedAP.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP""]"), m_NamepaceManager)
            If Not (IPAddress Is Nothing) Then
                Address.IPAddress = IPAddress.Value
            End If
            Dim SubNetAddress As XPathNavigator = ConnectedAP.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP-SUBNET""]"), m_NamepaceManager)
            If Not (SubNetAddress Is Nothing) Then
                Address.SubNetMask = SubNetAddress.Value
            End If
            Dim GatewayAddress As XPathNavigator = ConnectedAP.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP-GATEWAY""]"), m_NamepaceManager)
            If Not (GatewayAddress Is Nothing) Then
                Address.Gateway = GatewayAddress.Value
            End If

        End If

        Return bFound

    End Function

    Public Function CreateHighPerformGooseDataset(ByVal IEDName As String, ByVal APName As String) As cDataSet_definition
        Dim ReturnDataSet As cDataSet_definition = Nothing

        ' The source LN is fixed: LDevice "System", prefix "Gos", class GGIO, instance "2".
        ' Without it the function returns Nothing.
        Dim LNInstNode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName &
                                                                       """]/AccessPoint[@name=""" & APName &
                                                                       """]/Server/LDevice[@inst=""System""]/" &
                                                                       "LN[@prefix=""Gos"" and @lnClass=""GGIO"" and @inst=""2""]"), m_NamepaceManager)
        If Not (LNInstNode Is Nothing) Then
            'now find the associated LN Type
            Dim LNTypeNodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNInstNode.GetAttribute("lnType", "") & """]/DO[@type=""SPS_D""]"), m_NamepaceManager)
            'now find all the Data attributes present
            Dim DADefNodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""SPS_D""]/DA[@fc=""ST""]"), m_NamepaceManager)

            If Not (LNTypeNodes Is Nothing) And Not (DADefNodes Is Nothing) Then
                Dim FCDACount As UInt32 ' number of elements to allocate (n*m)
                ' One path per DO and DA pair: 4 SPS_D DOs and 3 ST attributes give 12 paths.
                ' Paths are ordered DO first, so paths 0 to 2 belong to the first DO.
                FCDACount = LNTypeNodes.Count * DADefNodes.Count
                'and create the paths
                Dim ThePaths(-1) As cPath
                Array.Resize(ThePaths, FCDACount)
                Dim DANames(DADefNodes.Count) As String
                Dim i As Integer = 0
                For Each DANode As XPathNavigator In DADefNodes
                    DANames(i) = DANode.GetAttribute("name", "")
                    i += 1
                Next
                Dim n As Integer = 0
                For Each LNTypeNode As XPathNavigator In LNTypeNodes
                    Dim DOName = LNTypeNode.GetAttribute("name", "")

                    For m As Integer = 0 To DADefNodes.Count - 1

                        ThePaths(n) = New cPath
                        'complete path with the DA's FC
                        ThePaths(n).DOName = DOName
                        ThePaths(n).DAName = DANames(m)
                        ThePaths(n).LD.Inst = "System"
                        ThePaths(n).LN.Prefix = "Gos"
                        ThePaths(n).LN.lnClass = "GGIO"
                        ThePaths(n).LN.Inst = "2"
                        ThePaths(n).FC = "ST"
                        ThePaths(n).nDACount = 1
                        n += 1
                    Next
                Next
                ' The dataset sits on LLN0 of the System device, while its members point at the
                ' GGIO node above; nAttrCount equals the number of paths.
                ReturnDataSet = New cDataSet_definition
                With ReturnDataSet
                    .Name = "HighPerformGOOSE"
                    .Description = ""
                    .Location.LD.Inst = "System"
                    .Location.LN.lnClass = "LLN0"
                    .Location.LN.Prefix = ""
                    .Location.LN.Inst = ""
                    .FCDA_elements = ThePaths
                    .nAttrCount = FCDACount
                End With
            End If
        End If
        Return ReturnDataSet
    End Function
    Public Function Extract_Dataset_definitions(ByVal IEDName As String, ByVal APName As String) As cDataSet_definition()
        ' returns the datasets defined for a particular IED and Access Point
        Dim DSs(-1) As cDataSet_definition
        Dim i As Integer = 0

        Dim nodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName &
                                                                       """]/AccessPoint[@name=""" & APName &
                                                                       """]/Server/LDevice/LN0/DataSet" &
                                                                       " | ./SCL/IED[@name=""" & IEDName &
                                                                       """]/AccessPoint[@name=""" & APName &
                                                                       """]/Server/LDevice/LN/DataSet"), m_NamepaceManager)
        Array.Resize(DSs, nodes.Count)
        For Each dsnode As XPathNavigator In nodes
            ' Two levels up from a DataSet is its LDevice, whether the parent is LN0 or LN.
            Dim lddatasetnav As XPathNavigator = dsnode.SelectSingleNode("../..", m_NamepaceManager)
            Dim lndatasetnav As XPathNavigator = dsnode.SelectSingleNode("..", m_NamepaceManager)
            Dim dataset_elements As XPathNodeIterator = dsnode.Select(AppendNamespace("./FCDA"), m_NamepaceManager)
            Dim j As Integer = 0

            DSs(i) = New cDataSet_definition
            DSs(i).Name = dsnode.GetAttribute("name", "")
            DSs(i).Description = dsnode.GetAttribute("desc", "")
            DSs(i).Location.LD.Inst = lddatasetnav.GetAttribute("inst", "")
            DSs(i).Location.LN.Prefix = lndatasetnav.GetAttribute("prefix", "")
            DSs(i).Location.LN.lnClass = lndatasetnav.GetAttribute("lnClass", "")
            DSs(i).Location.LN.Inst = lndatasetnav.GetAttribute("inst", "")
            ' if this is LN0 then lnclass = LLN0 if not set
            If lndatasetnav.LocalName.Equals("LN0") Then
                If String.IsNullOrEmpty(DSs(i).Location.LN.lnClass) Then
                    ' no class therefore LLN0
                    DSs(i).Location.LN.lnClass = "LLN0"

                End If

            End If
            ' now run thought the element list in xml and build the array
            Array.Resize(DSs(i).FCDA_elements, dataset_elements.Count)
            ' j restarts for each dataset, and the FCDA array keeps the order of the file.
            For Each fcdanav As XPathNavigator In dataset_elements

                DSs(i).FCDA_elements(j) = New cPath
                DSs(i).FCDA_elements(j).LD.Inst = fcdanav.GetAttribute("ldInst", "")
                DSs(i).FCDA_elements(j).LN.Prefix = fcdanav.GetAttribute("prefix", "")
                DSs(i).FCDA_elements(j).LN.lnClass = fcdanav.GetAttribute("lnClass", "")
                DSs(i).FCDA_elements(j).LN.Inst = fcdanav.GetAttribute("lnInst", "")
                DSs(i).FCDA_elements(j).DOName = fcdanav.GetAttribute("doName", "")
                DSs(i).FCDA_elements(j).DAName = fcdanav.GetAttribute("daName", "")
                DSs(i).FCDA_elements(j).FC = fcdanav.GetAttribute("fc", "")
                ' The DA count is looked up by IED name only; the access point plays no part in
                ' it.
                Dim nda = GetDACountInFCDA(IEDName, DSs(i).FCDA_elements(j))
                DSs(i).FCDA_elements(j).nDACount = nda ' get the number of da's if we can
                j += 1
            Next


            i += 1
        Next
        Return (DSs)

    End Function


    Public Function Extract_Dataset_definition(ByVal IEDName As String,
                                               ByVal APName As String,
                                               ByVal LDName As cLogicalDeviceID,
                                               ByVal LNName As cLogicalNodeID,
                                               ByVal DatasetName As String) As cDataSet_definition

        Dim ReturnDataSet(-1) As cDataSet_definition
        ' get all the datasets that match the initial request of data and access point
        Dim AllDatasets() As cDataSet_definition = Extract_Dataset_definitions(IEDName, APName)

        ' run thought all found datatsets to see if one matches all the paramters given
        If Not (AllDatasets Is Nothing) Then
            ' The first dataset matching name, LD instance and LN SCL name wins. All three
            ' comparisons are ordinal and case-sensitive, and Nothing is returned when none match.
            For Each AnyDataset As cDataSet_definition In AllDatasets
                If String.Equals(AnyDataset.Name, DatasetName) Then
                    If String.Equals(AnyDataset.Location.LD.Inst, LDName.Inst) Then
                        If String.Equals(AnyDataset.Location.LN.SCL_name, LNName.SCL_name) Then
                            Return AnyDataset
                        End If
                    End If
                End If
            Next
        End If
        Return Nothing

    End Function
    ''' <summary>
    ''' gets the link between the logical node and it's instance details
    ''' </summary>
    ''' <param name="IEDName">name of the IED attribute</param>
    ''' <param name="SignalPath">Path of the signal we want to locate</param>
    ''' <returns>returns the string link of the logicalnodeinstance to the found </returns>
    Public Function GetLogicalNodeTemplate(ByVal IEDName As String, ByVal SignalPath As cPath) As String
        Dim LNTemplate As String = String.Empty
        Dim nodeLN As XPathNavigator
        ' The LN0 must carry lnClass and inst attributes equal to the path's values; in XPath an
        ' absent attribute never matches, even against an empty string.
        If (SignalPath.LN.lnClass = "LLN0") Then

            ' Any access point of the IED is searched, and the first match in document order is
            ' used.
            nodeLN = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName &
                                               """]/AccessPoint/Server/LDevice[@inst=""" & SignalPath.LD.Inst & """]/LN0[@lnClass=""" & SignalPath.LN.lnClass & """ and @inst=""" & SignalPath.LN.Inst & """]/@lnType"), m_NamepaceManager)
        Else
            'need to form the xpath based on the presense of the prefix of course
            Dim strLN As String = IIf(String.IsNullOrEmpty(SignalPath.LN.Prefix), _
                                      "LN[@lnClass=""" & SignalPath.LN.lnClass & """ and @inst=""" & SignalPath.LN.Inst & """]/@lnType", _
                                      "LN[@prefix=""" & SignalPath.LN.Prefix & """ and @lnClass=""" & SignalPath.LN.lnClass & """ and @inst=""" & SignalPath.LN.Inst & """]/@lnType")
            nodeLN = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName &
                                                      """]/AccessPoint/Server/LDevice[@inst=""" & SignalPath.LD.Inst & """]/" & strLN), m_NamepaceManager)

        End If
        If Not (nodeLN Is Nothing) Then
            LNTemplate = nodeLN.Value
        End If

        ' Returns an empty string when no matching node or lnType is found.
        Return LNTemplate
    End Function

#End Region ' Report definitions


End Class
