Imports System.Xml
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports SCL.AddressConfiguration
Imports ICSharpCode.SharpZipLib.Zip
Imports ASTEC = MELROVEX.AutomationSystems.ToolsAndConfigu.Common
Imports System.Xml.Schema
Imports System.Threading


Partial Public Class cSCL

#Region "2nd Eth Related Methods"

    ''' <summary>
    ''' Enumerate all the IEDs in the SCL File
    ''' </summary>
    ''' <returns>IEDIdentification List</returns>
    ''' <remarks>
    ''' It is assumed that the SCL File is FENNOZA name space
    ''' FENNOZA specific attributes like "Ed", "UniqueID" etc..
    ''' are used to identify the own-brand IEDs.
    ''' </remarks>
    Public Function GenerateIEDSummary(Optional ByVal withOneAccessPointOnly As Boolean = False) As cIEDIdentification()

        ' Instantiate the return value
        Dim arrIEDSummary As New List(Of cIEDIdentification)

        ' Select all the IEDs from the SCL File based on the namespace prgoramatically
        Dim CurrentAccessPoint As XPathNodeIterator
        ' Selects every AccessPoint of every IED, so the summary holds one entry per access point.
        ' An IED with two access points appears twice, with the same IED fields each time.
        CurrentAccessPoint = m_Navigator.Select(Me.AppendNamespace("./SCL/IED/AccessPoint"), m_NamepaceManager)

        For Each CurrentAPNode As XPathNavigator In CurrentAccessPoint

            ' Declared as Object, so the member names in the With block are bound at run time
            ' rather than checked at compile time.
            Dim ObjEachIEDIdentity As Object = New cIEDIdentification

            With ObjEachIEDIdentity
                .Filename = cSCL.m_SCLFilename  ' Set the name of the Loaded file
                .Connected = False
                ' Starts as True and is cleared below unless the parent IED carries a
                ' FennoZa-UniqueID Private element. The path "../Private" is relative to the
                ' AccessPoint, so it looks at the IED level.
                .MelrovexIED = True
                .ClockSource = False
                .SCLHeader = Me.GetSCLHeaderData()
                If CurrentAPNode.SelectSingleNode(Me.AppendNamespace("../Private[@type=""FennoZa-UniqueID""]"), m_NamepaceManager) Is Nothing Then
                    .MelrovexIED = False
                End If

                ' HasServer only records whether a Server child exists under this access point.
                .HasServer = If(CurrentAPNode.SelectSingleNode(Me.AppendNamespace("./Server"), m_NamepaceManager) IsNot Nothing, True, False)
                .APName = CurrentAPNode.GetAttribute("name", "")
                .APDescription = CurrentAPNode.GetAttribute("desc", "")
                ' Only the text "true", in any letter case, counts. A missing attribute (empty
                ' string), "1" or any other value leaves ClockSource False.
                .ClockSource = If(String.Equals(CurrentAPNode.GetAttribute("clock", "").ToLowerInvariant, "true"), True, False)

                ' Pickup the parent of the Access Point
                Dim IEDNode As XPathNavigator = CurrentAPNode.SelectSingleNode("..", m_NamepaceManager)

                ' With the flag set, an IED that has more than one AccessPoint is skipped for
                ' every one of its access points, not just the extra ones. Skipped entries are
                ' never added to the result.
                If Not withOneAccessPointOnly OrElse IEDNode.Select(Me.AppendNamespace("./AccessPoint"), m_NamepaceManager).Count = 1 Then
                    ' Continue to extract the information under this node only if the withOneAccessPointOnly is disabled or
                    ' If the flag is enabled, continue only if there's a single access point

                    .IEDName = IEDNode.GetAttribute("name", "")
                    .IEDDescription = IEDNode.GetAttribute("desc", "")
                    .IEDType = IEDNode.GetAttribute("type", "")
                    .IEDManufacturer = IEDNode.GetAttribute("manufacturer", "")
                    .ConfigRev = IEDNode.GetAttribute("configVersion", "")
                    .FpnSupport = GetFpnVersion(.IEDName)
                    .FpnTemplateVersion = GetFpnTemplateVersionNumber(.IEDName)  'changed to load Template Version from FPN file
                    .UniqueID = GetUniqueID(.IEDName)
                    .ModelNumbers = Me.GetModelNumbers(.IEDName)

                    ' Pickup the Subnetwork attribute
                    Dim ConnectedAPNode As XPathNavigator
                    ' The ConnectedAP must match both the IED name and the access point name. Only
                    ' the first match is used.
                    ConnectedAPNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & .IEDName & """ and @apName=""" & .APName & """]"), m_NamepaceManager)
                    ' Without a matching ConnectedAP the entry is still added, with Connected
                    ' False and no subnetwork, second subnet or VLAN data.
                    If ConnectedAPNode IsNot Nothing Then
                        .Connected = True
                        ' The subnetwork name is the name attribute of the SubNetwork element that
                        ' contains this ConnectedAP.
                        .SubNetworkName = ConnectedAPNode.SelectSingleNode("../@name", m_NamepaceManager).Value
                        ' The second subnet name is read only for IEDs that
                        ' IsRejuvenatedMelrovexIED accepts. For other IEDs SubNetName2 is not set
                        ' even when the Private element exists.
                        If IsRejuvenatedMelrovexIED(.IEDName) Then
                            'if the device is network redundant then.....->
                            .bRejuv = True
                            Dim subNetwork2 = ConnectedAPNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""2nd-SUBNET-NAME""]"), m_NamepaceManager)
                            If subNetwork2 IsNot Nothing Then
                                .SubNetName2 = subNetwork2.Value
                            End If
                        End If

                        ' Only ever set to True here. Otherwise VLANSupport is left at whatever
                        ' the new cIEDIdentification holds.
                        If IsDeviceSupportsVLAN(.IEDName) Then
                            .VLANSupport = True
                        End If
                    End If
                    ' Entries are added in document order of the AccessPoint elements.
                    arrIEDSummary.Add(ObjEachIEDIdentity)
                End If
            End With
        Next

        Return arrIEDSummary.ToArray
    End Function

    ''' <summary>
    ''' Extract the Ethernet 1 address for a given IED and Access Point
    ''' </summary>
    ''' <param name="IEDName">Name of IED</param>
    ''' <param name="APName">Access Point Name</param>
    ''' <returns>The details of the IX-1 address</returns>
    ''' <remarks></remarks>
    Public Function ExtractAddressConfiguration(ByVal IEDName As String, ByVal APName As String) As cEthConfiguration

        ' An object is always returned. Connected False tells the caller that no matching
        ' ConnectedAP was found, and then only Timeout may be filled.
        Dim AddressDetails As New cEthConfiguration
        Dim ipSubnetNode As XPathNavigator
        AddressDetails.Connected = False

        ' Pickup the node for which address should be extracted
        Dim ConnectedAPNode As XPathNavigator
        ConnectedAPNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If ConnectedAPNode IsNot Nothing Then
            AddressDetails.Connected = True
            Dim AddressNode As XPathNavigator

            ' Read the IP Address
            AddressNode = ConnectedAPNode.SelectSingleNode(Me.AppendNamespace("./Address/P[@type=""IP""]"), m_NamepaceManager)
            If AddressNode IsNot Nothing Then
                AddressDetails.IPAddress = AddressNode.Value
            End If

            ' Read the Subnet mask
            ipSubnetNode = ConnectedAPNode.SelectSingleNode(Me.AppendNamespace("./Address/P[@type=""IP-SUBNET""]"), m_NamepaceManager)
            If ipSubnetNode IsNot Nothing Then
                AddressDetails.SubNetMask = ipSubnetNode.Value
            End If

            ' Read the default gateway
            Dim gateway As XPathNavigator = ConnectedAPNode.SelectSingleNode(Me.AppendNamespace("./Address/P[@type=""IP-GATEWAY""]"), m_NamepaceManager)
            If gateway IsNot Nothing Then
                AddressDetails.Gateway = gateway.Value
            End If

            ' Read the Default Media  (Copper , Fibre etc..)
            Dim AccessPortNode As XPathNavigator
            AccessPortNode = ConnectedAPNode.SelectSingleNode(Me.AppendNamespace("./PhysConn/P[@type=""Type""]"), m_NamepaceManager)
            If AccessPortNode IsNot Nothing Then
                AddressDetails.DefaultMedia = AccessPortNode.Value
            End If

            ' Read the Subnet Name
            Dim SubNetNode As XPathNavigator
            SubNetNode = ConnectedAPNode.SelectSingleNode("..", m_NamepaceManager)
            If SubNetNode IsNot Nothing Then
                AddressDetails.SubNetWorkName = SubNetNode.GetAttribute("name", "")
            End If

            '2.Port Assignment
            AddressDetails.Ports = GetPortAssignments(ConnectedAPNode, 1, 0)

        End If

        '3. Timeout details
        Dim nvTimeout As XPathNavigator
        ' The timeout comes from the IED's own AccessPoint/Server, not from the Communication
        ' section. It is read even when no ConnectedAP exists.
        nvTimeout = m_Navigator.SelectSingleNode(Me.AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/@timeout"), m_NamepaceManager)
        If nvTimeout IsNot Nothing Then
            AddressDetails.Timeout = nvTimeout.Value
        End If

        Return AddressDetails

    End Function

    ''' <summary>
    ''' Get the Second Ethernet Address Parameters
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEth2AddressDetails(ByVal IEDName As String, ByVal APName As String) As cEthConfiguration

        ' Stays Nothing when no ConnectedAP matches. Unlike ExtractAddressConfiguration, this
        ' returns no object at all in that case, so callers must check for Nothing.
        Dim EthernetDetails As cEthConfiguration = Nothing
        Dim AccessPointNode As XPathNavigator
        Dim address1Node As XPathNavigator

        ' Seek the connection node for the given IED details
        AccessPointNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If AccessPointNode IsNot Nothing Then
            EthernetDetails = New cEthConfiguration

            ' 1. Get the 2nd SubNetwork Name
            Dim SubNetNameNode As XPathNavigator
            ' Second-interface settings are kept as Private elements on the ConnectedAP rather
            ' than in its Address/P list. Each one that is missing simply leaves the matching
            ' field unset.
            SubNetNameNode = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""2nd-SUBNET-NAME""]"), m_NamepaceManager)
            If SubNetNameNode IsNot Nothing Then
                EthernetDetails.SubNetWorkName = SubNetNameNode.Value
            End If

            ' 2. Get the IP Address
            address1Node = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""2nd-IP""]"), m_NamepaceManager)
            If address1Node IsNot Nothing Then
                EthernetDetails.IPAddress = address1Node.Value
            End If

            ' 3. Get The SubnetMask
            address1Node = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""2nd-IP-SUBNET""]"), m_NamepaceManager)
            If address1Node IsNot Nothing Then
                EthernetDetails.SubNetMask = address1Node.Value
            End If

            ' 4. Get the Default Gateway
            address1Node = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""2nd-IP-GATEWAY""]"), m_NamepaceManager)
            If address1Node IsNot Nothing Then
                EthernetDetails.Gateway = address1Node.Value
            End If

            ' 5. Ports   2nd Eth Port -    iface="1- ETH1 2- ETH2"
            EthernetDetails.Ports = GetPortAssignments(AccessPointNode, 2, 0)

        End If

        Return EthernetDetails

    End Function

    ''' <summary>
    ''' Check whether the Eth 1 address configuration has VLAN information
    ''' </summary>
    ''' <param name="IEDName">Name of IED</param>
    ''' <param name="APName">ACcess point name</param>
    ''' <returns>True if VLANs are configured</returns>
    ''' <remarks></remarks>
    Public Function AreVLANsConfigured(ByVal IEDName As String, ByVal APName As String) As Boolean

        ' False is the answer whenever any level of the path is missing.
        Dim bResult As Boolean = False
        Dim AccessPointNode As XPathNavigator
        Dim supportVLANDetailsNode As XPathNavigator

        ' Seek the connection node for the given IED details
        AccessPointNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If AccessPointNode IsNot Nothing Then

            supportVLANDetailsNode = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""FennoZa-VlanDetails""]"), m_NamepaceManager)
            If supportVLANDetailsNode IsNot Nothing Then

                Dim SupportedVLANNode As XPathNavigator
                SupportedVLANNode = supportVLANDetailsNode.SelectSingleNode(Me.AppendNamespace("./SupportedVLANs", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If SupportedVLANNode IsNot Nothing Then
                    ' Boolean.TryParse accepts only "True" or "False" in any letter case. An empty
                    ' or other value, including "1", sets bResult to False.
                    Boolean.TryParse(SupportedVLANNode.GetAttribute("configured", String.Empty), bResult)
                End If
            End If

        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Check whether the Eth 2 port assignments have been configured
    ''' </summary>
    ''' <param name="IEDName">Name of IED</param>
    ''' <param name="APName">Access Point Name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsPortAssignmentConfigured(ByVal IEDName As String, ByVal APName As String) As Boolean

        Dim bResult As Boolean = False
        Dim AccessPointNode As XPathNavigator
        Dim PortAssignmentDetailsNode As XPathNavigator

        ' Seek the connection node for the given IED details
        AccessPointNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If AccessPointNode IsNot Nothing Then
            PortAssignmentDetailsNode = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""FennoZa-PortAssignmentDetails""]"), m_NamepaceManager)
            If PortAssignmentDetailsNode IsNot Nothing Then
                Dim PortAssignmentsNode As XPathNavigator
                PortAssignmentsNode = PortAssignmentDetailsNode.SelectSingleNode(Me.AppendNamespace("./PortAssignments", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If PortAssignmentsNode IsNot Nothing Then
                    ' Same parsing rule as AreVLANsConfigured: only "true" or "false" text is
                    ' understood, and anything else gives False.
                    Boolean.TryParse(PortAssignmentsNode.GetAttribute("configured", String.Empty), bResult)
                End If
            End If
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Extract Ethernet 1 VLAN Details
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEth1VLANDetails(ByVal IEDName As String, ByVal APName As String) As cVLANConfiguration()

        Return Me.GetVLANDetailsForEth(IEDName, APName, 1)

    End Function

    ''' <summary>
    ''' Extract Ethernet 2 VLAN Details
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEth2VLANDetails(ByVal IEDName As String, ByVal APName As String) As cVLANConfiguration()

        Return Me.GetVLANDetailsForEth(IEDName, APName, 2)

    End Function

    ''' <summary>
    ''' Get The VLAN Details for Specified Ethernet ie First Ethernet or Second Ethernet
    ''' </summary>
    ''' <param name="IEDName">IED Name</param>
    ''' <param name="APName">Access Point</param>
    ''' <param name="EthId">1 for Eth1 , 2 for Eth 2</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetVLANDetailsForEth(ByVal IEDName As String, ByVal APName As String, ByVal EthId As Integer) As cVLANConfiguration()

        ' Starts as an empty array, so callers get an empty array, never Nothing, when the
        ' ConnectedAP, the VlanDetails Private element or SupportedVLANs is absent.
        Dim VLANsSupported() As cVLANConfiguration = {}
        Dim AccessPointNode As XPathNavigator
        Dim supportVLANDetailsNode As XPathNavigator
        Dim SupportedVLANNode As XPathNavigator
        Dim VLANNodes As XPathNodeIterator

        'Seek the node for this IED and Access Point name
        AccessPointNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If AccessPointNode IsNot Nothing Then

            supportVLANDetailsNode = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""FennoZa-VlanDetails""]"), m_NamepaceManager)
            If supportVLANDetailsNode IsNot Nothing Then

                SupportedVLANNode = supportVLANDetailsNode.SelectSingleNode(Me.AppendNamespace("./SupportedVLANs", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If SupportedVLANNode IsNot Nothing Then

                    ' Only VLAN elements whose interface attribute equals the Ethernet id (1 or 2)
                    ' are taken. The VLANs of both interfaces share one SupportedVLANs list.
                    VLANNodes = SupportedVLANNode.Select(Me.AppendNamespace("./VLAN[@interface=""" & EthId.ToString() & """]", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                    If VLANNodes IsNot Nothing Then

                        Dim ListVLANConfig As New List(Of cVLANConfiguration)
                        For Each objVLAN As XPathNavigator In VLANNodes

                            Dim objVLANConfig As New cVLANConfiguration
                            objVLANConfig.VLANName = objVLAN.GetAttribute("name", String.Empty)

                            Dim VLANId As Object = objVLAN.GetAttribute("vlanId", String.Empty)
                            ' A missing or empty vlanId becomes 0. The port lookup then uses
                            ' vlanId "0", the same key as the untagged port assignment of that
                            ' interface.
                            objVLANConfig.VLANId = If(String.IsNullOrEmpty(VLANId), 0, VLANId.ToString)

                            objVLANConfig.IPAddress = objVLAN.GetAttribute("ipAddress", String.Empty)
                            objVLANConfig.SubNetMask = objVLAN.GetAttribute("subnetMask", String.Empty)
                            objVLANConfig.Gateway = objVLAN.GetAttribute("gateway", String.Empty)
                            ' Ports are matched by interface and by this VLAN id. This is Nothing
                            ' when no matching Address exists under PortAssignments.
                            objVLANConfig.Ports = Me.GetPortAssignments(AccessPointNode, EthId, objVLANConfig.VLANId)

                            ' VLANs are returned in document order.
                            ListVLANConfig.Add(objVLANConfig)
                        Next

                        ' assign the results before returning
                        VLANsSupported = ListVLANConfig.ToArray
                    End If
                End If
            End If
        End If

        Return VLANsSupported
    End Function

    ''' <summary>
    ''' Get the Port Assignment Presentations
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    Public Function GetPortAssignmentPresentations(ByVal IEDName As String, ByVal APName As String) As cPortAssignmentsPresentation()

        ' An empty array is returned when the ConnectedAP or the PortAssignmentPresentations
        ' Private element is absent.
        Dim Presentations() As cPortAssignmentsPresentation = {}
        Dim PortAssignmentPresentationsNode As XPathNavigator
        Dim AccessPointNode As XPathNavigator

        ' Seek the connection node for the given IED details
        AccessPointNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If AccessPointNode IsNot Nothing Then

            PortAssignmentPresentationsNode = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""FennoZa-PortAssignmentPresentations""]"), m_NamepaceManager)
            If PortAssignmentPresentationsNode IsNot Nothing Then

                Dim ListPresentations As New List(Of cPortAssignmentsPresentation)
                Dim PortAssignmentPresentationNodes As XPathNodeIterator
                PortAssignmentPresentationNodes = PortAssignmentPresentationsNode.Select(Me.AppendNamespace("./PortAssignmentPresentation", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If PortAssignmentPresentationNodes IsNot Nothing Then
                    For Each objPortAssignmentPresntationNode As XPathNavigator In PortAssignmentPresentationNodes
                        Dim objPresentation = New cPortAssignmentsPresentation
                        objPresentation.CommDetail = objPortAssignmentPresntationNode.GetAttribute("commDetail", String.Empty)
                        ' MaxOccurs and MinOccurs are copied from the attributes with no range
                        ' check. A missing attribute yields an empty string.
                        objPresentation.MaxOccurs = objPortAssignmentPresntationNode.GetAttribute("maxOccurs", String.Empty)
                        objPresentation.MinOccurs = objPortAssignmentPresntationNode.GetAttribute("minOccurs", String.Empty)
                        objPresentation.Name = objPortAssignmentPresntationNode.GetAttribute("name", String.Empty)

                        Dim Nodes As XPathNodeIterator
                        Nodes = objPortAssignmentPresntationNode.Select(Me.AppendNamespace("./Port", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                        If Nodes IsNot Nothing Then
                            Dim ListPorts As New List(Of Integer)
                            For Each node As XPathNavigator In Nodes
                                ' ValueAsInt throws a FormatException when a Port element does not
                                ' hold integer text.
                                ListPorts.Add(node.ValueAsInt)
                            Next
                            ' A presentation with no Port children gets an empty array.
                            objPresentation.Ports = ListPorts.ToArray
                        End If

                        ListPresentations.Add(objPresentation)
                    Next
                End If
                ' Set whenever the Private element exists, even when the list is empty.
                Presentations = ListPresentations.ToArray
            End If
        End If

        Return Presentations
    End Function

    ''' <summary>
    ''' Extract Port Assignment Details
    ''' </summary>
    ''' <param name="AccessPoint">End Point for which the details are to extracted</param>
    ''' <param name="EthId">Id of Ethernet</param>
    ''' <returns>List Of Ports or Null if no port configured</returns>
    ''' <remarks></remarks>

    Public Function GetPortAssignments(ByVal AccessPoint As XPathNavigator, ByVal EthId As Integer, ByVal VlanId As String) As Integer()

        ' Returns Nothing, not an empty array, when the access point, the PortAssignmentDetails
        ' Private element, PortAssignments or the matching Address is missing. An Address with no
        ' Port children gives an empty array, so callers can tell "not configured" from
        ' "configured with no ports".
        If (AccessPoint IsNot Nothing) Then
            Dim PortAssignmentDetailsNode As XPathNavigator = AccessPoint.SelectSingleNode(Me.AppendNamespace("./Private[@type=""FennoZa-PortAssignmentDetails""]"), m_NamepaceManager)
            If PortAssignmentDetailsNode IsNot Nothing Then
                Dim res As New List(Of Integer)
                Dim PortAssignmentsNode As XPathNavigator = PortAssignmentDetailsNode.SelectSingleNode(Me.AppendNamespace("./PortAssignments", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If PortAssignmentsNode IsNot Nothing Then
                    ' Builds, for example, ./Address[@interface="2" and @vlanId="0"] for EthId 2
                    ' and VlanId "0". Both attributes must match exactly as text, so "010" does
                    ' not match "10".
                    Dim AddressXPath = "./Address[@interface=""" & EthId.ToString() & """"
                    AddressXPath += " and @vlanId=""" & VlanId & """]"

                    ' When several Address elements match, only the first one is used.
                    Dim AddressNode As XPathNavigator = PortAssignmentsNode.SelectSingleNode(Me.AppendNamespace(AddressXPath, FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                    If AddressNode IsNot Nothing Then
                        Dim Nodes As XPathNodeIterator = AddressNode.Select(Me.AppendNamespace("./Port", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                        If Nodes IsNot Nothing Then
                            Dim lstPorts As New List(Of Integer)
                            For Each node As XPathNavigator In Nodes
                                ' ValueAsInt throws a FormatException on a Port value that is not
                                ' an integer. Ports keep their document order.
                                lstPorts.Add(node.ValueAsInt)
                            Next
                            Return lstPorts.ToArray
                        End If
                    End If
                End If
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Extracts the TCP Keepalive time 
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTCPKeepAliveEd2(ByVal IEDName As String, ByVal APName As String) As UInt32
        ' 5 is returned when the ConnectedAP or the "TCP Keepalive" Private element is missing.
        Dim TCPKeepAlive As UInt32 = 5
        ' Seek the connection node for the given IED details
        Dim AccessPointNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)

        If (AccessPointNode IsNot Nothing) Then
            ' Pickup Keep Alive time
            Dim TcpKeepAliveNode As XPathNavigator = AccessPointNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""TCP Keepalive""]"), m_NamepaceManager)
            If TcpKeepAliveNode IsNot Nothing Then
                ' The conversion throws when the text is empty, not numeric, or outside the UInt32
                ' range.
                TCPKeepAlive = CType(TcpKeepAliveNode.Value, UInt32)
            End If
        End If

        Return TCPKeepAlive
    End Function

#End Region

#Region "2nd Gse Related Methods"

    ''' <summary>
    ''' Extract the IX-2 address information of an IED based on the IED Name and the Goose Control 
    ''' Block Name. This is applicable only for Second Generation Rejuvenated IEDs
    ''' </summary>
    ''' <param name="IEDName">Name of the IED</param>
    ''' <param name="APName">Name of the Access Point</param>
    ''' <param name="GCBName">Name of the GOOSE CB for which the information is to be extracted</param>
    ''' <param name="LDInst">GOOSE Control Block Node of the LDevice</param>
    ''' <returns>IX-2 Address Information</returns>
    ''' <remarks></remarks>
    Public Function ExtractGooseIx2AddressConfig(ByVal IEDName As String, ByVal APName As String, ByVal GCBName As String, ByVal LDInst As String) As cGooseAddressConfiguration

        ' Stays Nothing when no GSE matches, so callers must check for Nothing.
        Dim gooseAddressConfiguration As cGooseAddressConfiguration = Nothing
        Dim gseNode As XPathNavigator

        ' The GSE must sit under the ConnectedAP for this IED and access point, and match both the
        ' logical device instance and the control block name.
        gseNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]/GSE[@ldInst=""" & LDInst & """ and @cbName=""" & GCBName & """]"), m_NamepaceManager)
        If gseNode IsNot Nothing Then

            gooseAddressConfiguration = New cGooseAddressConfiguration
            ' Connected here means that the parent ConnectedAP carries a 2nd-SUBNET-NAME Private
            ' element. A GSE found without it still returns an object, but with Connected False.
            gooseAddressConfiguration.Connected = False
            ' Is this node an IX-2 Node
            Dim ifcType As XPathNavigator = gseNode.SelectSingleNode(Me.AppendNamespace("../Private[@type=""2nd-SUBNET-NAME""]"), m_NamepaceManager)
            If ifcType IsNot Nothing Then
                gooseAddressConfiguration.SubNetWorkName = ifcType.Value
                gooseAddressConfiguration.Connected = True
            End If

            ' Extract the MAC Address
            Dim addressNode As XPathNavigator = gseNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""MAC-2""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.MACAddress = addressNode.Value
            End If

            ' Extract the AppID
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""APPID-2""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.AppID = addressNode.Value
            End If

            ' Extract the VLAN
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""VLAN-2""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.VLANIdentifier = addressNode.Value
            End If

            ' Extract the VLAN Priority
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""VLAN-PRIORITY-2""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.VLANPriority = addressNode.Value
            End If

            ' Extract the publish configuration
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""Interface2-Publish-Enable""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                ' Only the exact text "1" enables publishing. Any other value, or a missing
                ' element, leaves bPublish as the new object set it.
                If addressNode.Value = "1" Then
                    gooseAddressConfiguration.bPublish = True
                End If
            End If

        End If

        Return gooseAddressConfiguration

    End Function


    ''' <summary>
    ''' Pickup the eth1 address information of a given IEd for a given GOOSE control Block
    ''' </summary>
    ''' <param name="IEDName">Name of IED</param>
    ''' <param name="APName">Access Point name</param>
    ''' <param name="GCBName">Name of GOOSE control block</param>
    ''' <param name="LDInst">Goose Control Block node of the LDevice</param>
    ''' <returns>Configured Eth1 address</returns>
    ''' <remarks></remarks>
    Public Function ExtractGooseAddressConfiguration(ByVal IEDName As String, ByVal APName As String, ByVal GCBName As String, ByVal LDInst As String) As cGooseAddressConfiguration

        ' An object is always returned. Connected False means no matching GSE was found and no
        ' other field is filled.
        Dim gooseAddressConfiguration As New cGooseAddressConfiguration
        gooseAddressConfiguration.Connected = False

        ' Pickup the GSE node of the ConnectedAP
        Dim gseNode As XPathNavigator
        gseNode = m_Navigator.SelectSingleNode(Me.AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]/GSE[@ldInst=""" & LDInst & """ and @cbName=""" & GCBName & """]"), m_NamepaceManager)
        If gseNode IsNot Nothing Then

            gooseAddressConfiguration.Connected = True
            ' Pickup the network name which is stored as the Parent name
            Dim NetworkNode As XPathNavigator
            ' "../.." goes from the GSE up through the ConnectedAP to its SubNetwork, whose name
            ' attribute is the network name.
            NetworkNode = gseNode.SelectSingleNode("../..", m_NamepaceManager)
            If NetworkNode IsNot Nothing Then
                gooseAddressConfiguration.SubNetWorkName = NetworkNode.GetAttribute("name", "")
            End If

            ' Pickup the MACAddress, APID and VLAN
            Dim addressNode As XPathNavigator
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Address/P[@type=""MAC-Address""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.MACAddress = addressNode.Value
            End If
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Address/P[@type=""APPID""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.AppID = addressNode.Value
            End If
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Address/P[@type=""VLAN-ID""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.VLANIdentifier = addressNode.Value
            End If
            addressNode = gseNode.SelectSingleNode(Me.AppendNamespace("./Address/P[@type=""VLAN-PRIORITY""]"), m_NamepaceManager)
            If addressNode IsNot Nothing Then
                gooseAddressConfiguration.VLANPriority = addressNode.Value
            End If

            'publish enable flag will be set to true for release versions before adding any goose publisher in gse manager IED
            'ie if no goose publishers are configured or if no goose subscriber/publishers are configured.once a publisher is added , control block information will be saved using UpdateGooseInformation() 
            'as per control block and will have element like<Private type = "Interface1-Publish-Enable">1</Private > which should be used to populate the Eth-1 Goose publisher tab for the device

            gooseAddressConfiguration.bPublish = True
            ' For these IEDs the Private flag overrides the default only when present. Then "1"
            ' enables publishing and any other text disables it. All other IEDs always publish.
            If IsRejuvenatedMelrovexIED(IEDName) Then
                Dim publishEnableTag As XPathNavigator = gseNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""Interface1-Publish-Enable""]"), m_NamepaceManager)
                If publishEnableTag IsNot Nothing Then
                    If publishEnableTag.Value = "1" Then
                        gooseAddressConfiguration.bPublish = True
                    Else
                        gooseAddressConfiguration.bPublish = False
                    End If
                End If
            Else
                gooseAddressConfiguration.bPublish = True
            End If

            ' Pickup the MinTime
            Dim minTimeNode As XPathNavigator = gseNode.SelectSingleNode(Me.AppendNamespace("./MinTime"), m_NamepaceManager)
            If minTimeNode IsNot Nothing Then
                gooseAddressConfiguration.MinTime = minTimeNode.Value
            End If

            ' Pickup the Max Time
            Dim maxTimeNode As XPathNavigator = gseNode.SelectSingleNode(Me.AppendNamespace("./MaxTime"), m_NamepaceManager)
            If maxTimeNode IsNot Nothing Then
                gooseAddressConfiguration.MaxTime = maxTimeNode.Value
            End If

            ' Extract the repeat transmission
            Dim repeatIncrementNode As XPathNavigator = gseNode.SelectSingleNode(Me.AppendNamespace("./Private[@type=""GOOSE Repeat Transmission Increment""]"), m_NamepaceManager)
            ' An empty value is skipped. Otherwise CUInt throws when the text is not a number that
            ' fits a UInt32.
            If repeatIncrementNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(repeatIncrementNode.Value) Then
                gooseAddressConfiguration.Increment = CUInt(repeatIncrementNode.Value)
            End If
        End If

        Return gooseAddressConfiguration


    End Function

#End Region

End Class
