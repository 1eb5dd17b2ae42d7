' Reads communication and GOOSE settings for IEDs out of the SCL document held by m_Navigator,
' resolving every path through AppendNamespace and m_NamepaceManager. Most lookups first find the
' ConnectedAP whose iedName and apName equal the caller's names. They then read its Private
' elements, its GSE children or the standard Address/P parameters. The SNTP, control-block and
' signal readers instead walk the IED/AccessPoint/Server/LDevice tree. Paths inside private
' content, such as VLAN lists and port assignments, pass the extra namespace prefix constant, and
' GetPortAssignments is the shared helper that turns one Address entry into port numbers for both
' the second-interface and VLAN readers. Missing elements generally leave fields unassigned or
' yield an empty array, Nothing or a default, while converting malformed numeric text can throw.
Imports System.Collections.Generic
Imports System.Xml.XPath
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Xml.Schema


Partial Public Class cSCL

    '************************************************
    'DPA specific.
    ''' <summary>
    ''' Method to extract the Ethernet 2 Address configuration for an IED given its access point.
    ''' </summary>
    ''' <param name="IEDName">Name attribute of the IED for which Ethernet address configuration is required.</param>
    ''' <param name="APName">Name attribute of the access point for which Ethernet address configuration is required.</param>
    ''' <returns>Returns Ethernet 2 address configured.</returns>
    ''' <remarks>In case of DPA scenarios, SCL files will contain one connected AP associated with IED and corresponding access point. 
    ''' Otherwise, algorithm need to be reconsidered.
    ''' This function is added for #126788</remarks>
    Public Function GetEth2AddressDetails(IEDName As String, APName As String) As cEthConfiguration
        Dim nReturnConfig As cEthConfiguration

        Dim nAccessPoint As XPathNavigator

        ' Stays Nothing when no ConnectedAP matches both names, so callers must test the result
        ' before using it.
        nReturnConfig = Nothing

        ' The first ConnectedAP in document order under any SubNetwork is used; both names are
        ' compared to the attribute text literally.
        nAccessPoint = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If nAccessPoint IsNot Nothing Then
            'We need either to detect the IEC edition to look for the correct AccessPoint or use a generic XPATH language
            Dim nNode As XPathNavigator
            ' The object is created as soon as the ConnectedAP exists, so an access point without
            ' any 2nd-* privates still yields a configuration whose address fields are simply not
            ' assigned here.
            nReturnConfig = New cEthConfiguration()

            ' Each 2nd-* Private is looked up independently among the ConnectedAP's direct
            ' children; a missing one leaves its field untouched, and when duplicates exist the
            ' first one in document order wins.
            nNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""2nd-SUBNET-NAME""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnConfig.SubNetWorkName = nNode.Value
            End If

            nNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""2nd-IP""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnConfig.IPAddress = nNode.Value
            End If

            nNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""2nd-IP-SUBNET""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnConfig.SubNetMask = nNode.Value
            End If

            nNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""2nd-IP-GATEWAY""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnConfig.Gateway = nNode.Value
            End If

            ' Whereas for the GOOSE in DPA both private node subnetwork name and the ipAddress will be used to match and get the address
            ' For publishing of goose, the information we need is network, vlan priority and vlan id and these are obtained from the port assignments private node.
            ' The vlan id needs to be obtained only from port assignments, as the matching of the vlan id in port assignments and the vlan data will be done in Ix2
            ' for the subnetwork name and the ip address obtained from the gse path.

            nReturnConfig.Ports = Me.GetPortAssignments(nAccessPoint, 2, CStr(0))
        End If

        ' Just before this return, Ports was filled from the Address entry with interface 2 and
        ' vlanId "0". It is Nothing when the port-assignment private, its PortAssignments element
        ' or that Address is missing, and an empty array when the Address has no Port children.
        Return nReturnConfig
    End Function

    ''' <summary>
    ''' True only when the SupportedVLANs element in the FennoZa-VlanDetails private carries
    ''' configured="true", in any letter case.
    ''' </summary>
    Public Function AreVLANsConfigured(IEDName As String, APName As String) As Boolean
        Dim nReturnConfigured As Boolean

        Dim nAccessPoint As XPathNavigator
        Dim nVlanDetailsPrivateNode As XPathNavigator
        Dim nSupportedVlanNode As XPathNavigator
        Dim nVlanPrivateNodeConfiguredAttributeVal As String

        nReturnConfigured = False

        ' Same ConnectedAP lookup as the other readers; without a match the method returns the
        ' initial False.
        nAccessPoint = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If nAccessPoint IsNot Nothing Then
            nVlanDetailsPrivateNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-VlanDetails""]"), m_NamepaceManager)
            If nVlanDetailsPrivateNode IsNot Nothing Then
                ' SupportedVLANs sits inside the private's content, so its path is passed with the
                ' prefix constant, unlike the Private element itself.
                nSupportedVlanNode = nVlanDetailsPrivateNode.SelectSingleNode(AppendNamespace("./SupportedVLANs", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If nSupportedVlanNode IsNot Nothing Then
                    nVlanPrivateNodeConfiguredAttributeVal = nSupportedVlanNode.GetAttribute("configured", String.Empty)
                    ' GetAttribute gives an empty string for a missing attribute, and TryParse
                    ' then writes False. Text such as "1" or "yes" also fails to parse and gives
                    ' False, while " True " parses because surrounding white space is ignored.
                    Boolean.TryParse(nVlanPrivateNodeConfiguredAttributeVal, nReturnConfigured)
                End If
            End If
        End If

        Return nReturnConfigured
    End Function

    ''' <summary>
    ''' True only when the PortAssignments element in the FennoZa-PortAssignmentDetails private
    ''' carries configured="true", in any letter case.
    ''' </summary>
    Public Function IsPortAssignmentConfigured(IEDName As String, APName As String) As Boolean
        Dim nReturnConfigured As Boolean

        Dim nAccessPoint As XPathNavigator
        Dim nVlanDetailsPrivateNode As XPathNavigator
        Dim nPortAssignmentNode As XPathNavigator
        Dim nPortAssignmentPrivateNodeConfiguredAttributeVal As String

        nReturnConfigured = False

        nAccessPoint = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If nAccessPoint IsNot Nothing Then
            ' Reads the same PortAssignmentDetails private that GetPortAssignments uses, so True
            ' here means that GetPortAssignments will reach the PortAssignments element. The
            ' matching Address may still be missing.
            nVlanDetailsPrivateNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-PortAssignmentDetails""]"), m_NamepaceManager)
            If nVlanDetailsPrivateNode IsNot Nothing Then
                nPortAssignmentNode = nVlanDetailsPrivateNode.SelectSingleNode(AppendNamespace("./PortAssignments", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If nPortAssignmentNode IsNot Nothing Then
                    ' An absent configured attribute gives an empty string, which TryParse turns
                    ' into False.
                    nPortAssignmentPrivateNodeConfiguredAttributeVal = nPortAssignmentNode.GetAttribute("configured", String.Empty)
                    Boolean.TryParse(nPortAssignmentPrivateNodeConfiguredAttributeVal, nReturnConfigured)
                End If
            End If
        End If

        Return nReturnConfigured
    End Function

    ''' <summary>
    ''' Interface number 1 selects VLAN elements with interface="1" and, for each of them, port
    ''' Address entries with interface="1".
    ''' </summary>
    Public Function GetEth1VLANDetails(IEDName As String, APName As String) As cVLANConfiguration()
        Return GetVLANDetailsForEth(IEDName, APName, 1)
    End Function

    ''' <summary>
    ''' Interface number 2 works the same way as the Eth1 reader, with "2" compared against the
    ''' interface attributes.
    ''' </summary>
    Public Function GetEth2VLANDetails(IEDName As String, APName As String) As cVLANConfiguration()
        Return GetVLANDetailsForEth(IEDName, APName, 2)
    End Function

    ''' <summary>
    ''' Walks ConnectedAP, the VlanDetails private, SupportedVLANs and then its VLAN children whose
    ''' interface equals EthId. It builds one cVLANConfiguration per VLAN in document order. If any
    ''' level is missing, the zero-length array declared first is returned, never Nothing.
    ''' </summary>
    Private Function GetVLANDetailsForEth(IEDName As String, APName As String, EthId As Integer) As cVLANConfiguration()
        ' Declaring the bound as -1 creates a zero-length array, so callers can loop over the
        ' result without a Nothing check.
        Dim nReturnVlanDetails(-1) As cVLANConfiguration

        Dim nAccessPoint As XPathNavigator
        Dim nVlanDetailsPrivateNode As XPathNavigator
        Dim nSupportedVlanNode As XPathNavigator
        Dim nVLANNodes As XPathNodeIterator

        nAccessPoint = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If nAccessPoint IsNot Nothing Then
            nVlanDetailsPrivateNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-VlanDetails""]"), m_NamepaceManager)
            If nVlanDetailsPrivateNode IsNot Nothing Then
                nSupportedVlanNode = nVlanDetailsPrivateNode.SelectSingleNode(AppendNamespace("./SupportedVLANs", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If nSupportedVlanNode IsNot Nothing Then
                    ' EthId.ToString() must equal the attribute text exactly, so interface="01"
                    ' does not match EthId 1.
                    nVLANNodes = nSupportedVlanNode.Select(AppendNamespace("./VLAN[@interface=""" & EthId.ToString() & """]", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                    If nVLANNodes IsNot Nothing Then
                        Dim nAllVlans As New List(Of cVLANConfiguration)

                        For Each nVlanNode As XPathNavigator In nVLANNodes
                            Dim nVLANAttr As Object
                            Dim nVLan As New cVLANConfiguration()

                            nVLan.VLANName = nVlanNode.GetAttribute("name", String.Empty)
                            nVLANAttr = nVlanNode.GetAttribute("vlanId", String.Empty)
                            ' A missing or empty vlanId becomes "0". For example, vlanId="" gives
                            ' "0" and vlanId="10" gives "10", so the port lookup below always
                            ' receives a non-empty id.
                            nVLan.VLANId = CStr(If(String.IsNullOrEmpty(CStr(nVLANAttr)), CObj(0), nVLANAttr.ToString()))
                            ' ipAddress, subnetMask and gateway are copied as raw text; absent
                            ' attributes give empty strings and no format is checked.
                            nVLan.IPAddress = nVlanNode.GetAttribute("ipAddress", String.Empty)
                            nVLan.SubNetMask = nVlanNode.GetAttribute("subnetMask", String.Empty)
                            nVLan.Gateway = nVlanNode.GetAttribute("gateway", String.Empty)

                            ' Uses the normalised VLANId. For interface 2 and vlanId "10" this
                            ' looks for Address[@interface="2" and @vlanId="10"], and a VLAN
                            ' without vlanId is matched against vlanId "0". Ports is Nothing when
                            ' no such Address exists.
                            nVLan.Ports = GetPortAssignments(nAccessPoint, EthId, nVLan.VLANId)

                            nAllVlans.Add(nVLan)
                        Next

                        ' An existing SupportedVLANs element with no VLAN children for this
                        ' interface also ends here with an empty array.
                        nReturnVlanDetails = nAllVlans.ToArray()
                    End If
                End If
            End If
        End If

        Return nReturnVlanDetails
    End Function

    ''' <summary>
    ''' Reads every PortAssignmentPresentation under the ConnectedAP's PortAssignmentPresentations
    ''' private. Four attributes are copied as text and the Port children are collected as integers.
    ''' A missing ConnectedAP or private, or a private without presentations, gives a zero-length
    ''' array.
    ''' </summary>
    Public Function GetPortAssignmentPresentations(IEDName As String, APName As String) As cPortAssignmentsPresentation()
        Dim nPortAssignments(-1) As cPortAssignmentsPresentation
        Dim nAccessPoint As XPathNavigator
        Dim nPortAssignmentPresentationPrivate As XPathNavigator
        Dim nPresentationNodes As XPathNodeIterator

        nAccessPoint = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If nAccessPoint IsNot Nothing Then
            nPortAssignmentPresentationPrivate = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-PortAssignmentPresentations""]"), m_NamepaceManager)
            If nPortAssignmentPresentationPrivate IsNot Nothing Then
                Dim nAllPresentations As New List(Of cPortAssignmentsPresentation)
                Dim nPresentation As cPortAssignmentsPresentation
                Dim nPortNodes As XPathNodeIterator

                nPresentationNodes = nPortAssignmentPresentationPrivate.Select(AppendNamespace("./PortAssignmentPresentation", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If nPresentationNodes IsNot Nothing Then
                    For Each nNode As XPathNavigator In nPresentationNodes
                        nPresentation = New cPortAssignmentsPresentation()

                        nPresentation.CommDetail = nNode.GetAttribute("commDetail", String.Empty)
                        ' MaxOccurs and MinOccurs are kept as the raw attribute strings; they are
                        ' neither converted to numbers nor compared here.
                        nPresentation.MaxOccurs = nNode.GetAttribute("maxOccurs", String.Empty)
                        nPresentation.MinOccurs = nNode.GetAttribute("minOccurs", String.Empty)
                        nPresentation.Name = nNode.GetAttribute("name", String.Empty)

                        '<Port>7</Port>
                        'A fixed integer value would be sufficient at the moment, but a list is required.
                        nPortNodes = nNode.Select(AppendNamespace("./Port", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                        If nPortNodes IsNot Nothing Then
                            Dim nAllPorts As New List(Of Integer)

                            For Each nPortNode As XPathNavigator In nPortNodes
                                ' ValueAsInt converts the element text as an integer, so
                                ' <Port>7</Port> gives 7, while empty or non-integer text throws
                                ' and ends the whole call.
                                nAllPorts.Add(nPortNode.ValueAsInt)
                            Next
                            ' Assigned whenever the Port selection exists, so a presentation
                            ' without Port children gets an empty array rather than Nothing.
                            nPresentation.Ports = nAllPorts.ToArray()
                        End If

                        nAllPresentations.Add(nPresentation)
                    Next
                End If

                nPortAssignments = nAllPresentations.ToArray()
            End If
        End If

        Return nPortAssignments
    End Function

    ''' <summary>
    ''' The caller passes a navigator already positioned on a ConnectedAP; the Eth2 address reader
    ''' and the VLAN reader both rely on this. Only the first Address that matches both interface
    ''' and vlanId is used. Any missing level, or a Nothing AccessPoint, returns Nothing rather than
    ''' an empty array.
    ''' </summary>
    Public Function GetPortAssignments(AccessPoint As XPathNavigator, EthId As Integer, VlanId As String) As Integer()
        Dim nPortAssignmentsPrivate As XPathNavigator
        Dim nPortAssignmentNode As XPathNavigator
        Dim nPortAddress As XPathNavigator
        Dim nPortNodes As XPathNodeIterator
        Dim nAllPorts As List(Of Integer)
        Dim nProcess As String

        If AccessPoint IsNot Nothing Then
            nPortAssignmentsPrivate = AccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-PortAssignmentDetails""]"), m_NamepaceManager)
            If nPortAssignmentsPrivate IsNot Nothing Then
                nAllPorts = New List(Of Integer)

                nPortAssignmentNode = nPortAssignmentsPrivate.SelectSingleNode(AppendNamespace("./PortAssignments", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                If nPortAssignmentNode IsNot Nothing Then
                    ' VlanId is inserted verbatim. EthId 1 with VlanId "20" builds
                    ' ./Address[@interface="1" and @vlanId="20"], so an attribute written as "020"
                    ' does not match.
                    nProcess = "./Address[@interface=""" & EthId.ToString() & """ and @vlanId=""" & VlanId & """]"
                    nPortAddress = nPortAssignmentNode.SelectSingleNode(AppendNamespace(nProcess, FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                    If nPortAddress IsNot Nothing Then
                        nPortNodes = nPortAddress.Select(AppendNamespace("./Port", FENNOZA_NAMESPACE_PREFIX), m_NamepaceManager)
                        If nPortNodes IsNot Nothing Then
                            For Each nPortNode As XPathNavigator In nPortNodes
                                ' Port text is converted with ValueAsInt; a non-integer Port value
                                ' throws instead of being skipped.
                                nAllPorts.Add(nPortNode.ValueAsInt)
                            Next
                            ' Returning here gives an empty array for an Address without Port
                            ' children, which callers can tell apart from the Nothing below.
                            Return nAllPorts.ToArray()
                        End If
                    End If
                End If
            End If
        End If

        Return Nothing
    End Function

    Public Function GetTCPKeepAliveEd2(IEDName As String, APName As String) As UInteger
        Dim nReturnValue As UInteger

        Dim nAccessPoint As XPathNavigator
        Dim nPrivateNode As XPathNavigator

        ' Returned unchanged when the ConnectedAP or the TCP Keepalive private is missing.
        nReturnValue = 5 ' default Value of TCP keepAlive

        nAccessPoint = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)

        If nAccessPoint IsNot Nothing Then
            nPrivateNode = nAccessPoint.SelectSingleNode(AppendNamespace("./Private[@type=""TCP Keepalive""]"), m_NamepaceManager)
            If nPrivateNode IsNot Nothing Then
                ' CUInt converts the private's text: "10" gives 10 and "2.5" rounds to 2. Empty,
                ' non-numeric or negative text throws instead of falling back to the default of 5.
                nReturnValue = CUInt(nPrivateNode.Value)
            End If
        End If

        Return nReturnValue
    End Function

    ''' <summary>
    ''' Reads the second-interface GOOSE addressing kept in *-2 privates of the GSE that matches
    ''' ldInst and cbName. It returns Nothing when no such GSE exists, whereas
    ''' ExtractGooseAddressConfiguration always returns an object.
    ''' </summary>
    Public Function ExtractGooseIx2AddressConfig(IEDName As String, APName As String, GCBName As String, LDInst As String) As cGooseAddressConfiguration
        Dim nReturnAddressConfiguration As cGooseAddressConfiguration = Nothing
        Dim nGSENode As XPathNavigator

        ' The GSE must match all four names under the same ConnectedAP; the first match in
        ' document order is used.
        nGSENode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]" &
                                                        "/GSE[@ldInst=""" & LDInst & """ and @cbName=""" & GCBName & """]"), m_NamepaceManager)
        If nGSENode IsNot Nothing Then
            Dim nNode As XPathNavigator

            nReturnAddressConfiguration = New cGooseAddressConfiguration()
            nReturnAddressConfiguration.Connected = False

            ' ../ steps from the GSE up to its ConnectedAP, so the subnetwork name comes from the
            ' access-point level, the same private that GetEth2AddressDetails reads. The remaining
            ' privates are read from the GSE itself.
            nNode = nGSENode.SelectSingleNode(AppendNamespace("../Private[@type=""2nd-SUBNET-NAME""]"), m_NamepaceManager)

            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.SubNetWorkName = nNode.Value
                ' Connected here means only that the ConnectedAP carries a 2nd-SUBNET-NAME
                ' private. The GSE privates below are still read when it stays False.
                nReturnAddressConfiguration.Connected = True
            End If

            'MAC - 2
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Private[@type=""MAC-2""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.MACAddress = nNode.Value
            End If

            'APPID - 2
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Private[@type=""APPID-2""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                ' MACAddress, AppID, VLANIdentifier and VLANPriority are copied as text without
                ' any format or range check.
                nReturnAddressConfiguration.AppID = nNode.Value
            End If

            'VLAN ID - 2
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Private[@type=""VLAN-2""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.VLANIdentifier = nNode.Value
            End If

            'VLAN Priority - 2
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Private[@type=""VLAN-PRIORITY-2""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.VLANPriority = nNode.Value
            End If


            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Private[@type=""Interface2-Publish-Enable""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                ' Only the exact text "1" sets bPublish. Any other value, including "true", and a
                ' missing private leave bPublish unassigned by this method.
                If nNode.Value = "1" Then
                    nReturnAddressConfiguration.bPublish = True
                End If
            End If
        End If
        Return nReturnAddressConfiguration
    End Function

    ''' <summary>
    ''' Reads the first-interface GOOSE addressing from the standard Address/P elements of the
    ''' matching GSE, plus its timing values. An object is always returned; when no GSE matches,
    ''' only Connected=False is set and every other field is left unassigned.
    ''' </summary>
    Public Function ExtractGooseAddressConfiguration(IEDName As String, APName As String, GCBName As String, LDInst As String) As cGooseAddressConfiguration
        Dim nReturnAddressConfiguration As cGooseAddressConfiguration = New cGooseAddressConfiguration()
        Dim nGSENode As XPathNavigator

        nReturnAddressConfiguration.Connected = False
        nGSENode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]" &
                                                        "/GSE[@ldInst=""" & LDInst & """ and @cbName=""" & GCBName & """]"), m_NamepaceManager)
        If nGSENode IsNot Nothing Then
            Dim nAddressNode As XPathNavigator
            Dim nNode As XPathNavigator
            Dim nMinTime As XPathNavigator
            Dim nMaxTime As XPathNavigator
            Dim nIncrement As XPathNavigator

            ' Connected reflects only that the GSE exists, which is a different test from the one
            ' the Ix2 reader uses.
            nReturnAddressConfiguration.Connected = True
            ' ../.. climbs from the GSE through the ConnectedAP to the SubNetwork, whose name
            ' becomes SubNetWorkName. The path names no elements, so it is not passed through
            ' AppendNamespace.
            nAddressNode = nGSENode.SelectSingleNode("../..", m_NamepaceManager)

            If nAddressNode IsNot Nothing Then
                nReturnAddressConfiguration.SubNetWorkName = nAddressNode.GetAttribute("name", "")
            End If

            'MAC
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Address/P[@type=""MAC-Address""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.MACAddress = nNode.Value
            End If

            'APPID
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Address/P[@type=""APPID""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.AppID = nNode.Value
            End If

            'VLAN ID
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Address/P[@type=""VLAN-ID""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.VLANIdentifier = nNode.Value
            End If

            'VLAN Priority
            nNode = nGSENode.SelectSingleNode(AppendNamespace("./Address/P[@type=""VLAN-PRIORITY""]"), m_NamepaceManager)
            If nNode IsNot Nothing Then
                nReturnAddressConfiguration.VLANPriority = nNode.Value
            End If

            ' Publishing defaults to on. For IEDs where IsRejuvenatedMelrovexIED is true, an
            ' existing Interface1-Publish-Enable private overrides it: "1" gives True and any
            ' other text gives False. When that private is absent, the default stays.
            nReturnAddressConfiguration.bPublish = True

            If IsRejuvenatedMelrovexIED(IEDName) Then
                'bpublish
                nNode = nGSENode.SelectSingleNode(AppendNamespace("./Private[@type=""Interface1-Publish-Enable""]"), m_NamepaceManager)
                If nNode IsNot Nothing Then
                    nReturnAddressConfiguration.bPublish = (nNode.Value = "1")
                End If
                'Publish
            Else
                nReturnAddressConfiguration.bPublish = True
            End If

            'Min/Max times
            nMinTime = nGSENode.SelectSingleNode(AppendNamespace("./MinTime"), m_NamepaceManager)
            If nMinTime IsNot Nothing Then
                nReturnAddressConfiguration.MinTime = nMinTime.Value
            End If
            nMaxTime = nGSENode.SelectSingleNode(AppendNamespace("./MaxTime"), m_NamepaceManager)
            If nMaxTime IsNot Nothing Then
                nReturnAddressConfiguration.MaxTime = nMaxTime.Value
            End If

            'Increment Time
            nIncrement = nGSENode.SelectSingleNode(AppendNamespace("./Private[@type=""GOOSE Repeat Transmission Increment""]"), m_NamepaceManager)
            ' Empty text is skipped, so an empty private keeps Increment unassigned. Non-numeric
            ' or negative text still makes CUInt throw.
            If nIncrement IsNot Nothing AndAlso Not String.IsNullOrEmpty(nIncrement.Value) Then
                nReturnAddressConfiguration.Increment = CUInt(nIncrement.Value)
            End If
        End If
        Return nReturnAddressConfiguration
    End Function
    ''' <summary>
    ''' To check whether the GOOSE publishing PB flag is set if yes return true else false
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <param name="GCBName"></param>
    ''' <param name="LDInst"></param>
    ''' <returns></returns>
    ''' <remarks>For #117912</remarks>
    Public Function CheckGoosePBFlag(IEDName As String, APName As String, GCBName As String, LDInst As String) As Boolean
        ' Starts False, so a missing GSE and a missing GOOSE-Publishing-PB private both read as
        ' not set.
        Dim PublishPB As Boolean = False
        Dim nNode As XPathNavigator
        Dim nPrivateNode As XPathNavigator

        nNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]" &
                                                        "/GSE[@ldInst=""" & LDInst & """ and @cbName=""" & GCBName & """]"), m_NamepaceManager)

        If nNode IsNot Nothing Then
            'IsSetFlag
            nPrivateNode = nNode.SelectSingleNode(AppendNamespace("./Private[@type=""GOOSE-Publishing-PB""]"), m_NamepaceManager)

            ' For #Bug (#117912)
            If nPrivateNode IsNot Nothing AndAlso nPrivateNode.Value.ToLower() = "true" Then
                ' The comparison lowercases the text but does not trim it, so "True" and "TRUE"
                ' set the flag while " true" or "1" do not.
                PublishPB = True
            End If
        End If
        Return PublishPB

    End Function

    'This is required in layer creation steps for SNTP configuration.
    Public Function ExtractSNTPServers() As cSNTPServer()
        ' Produces one cSNTPServer per AccessPoint whose clock attribute is exactly "true", in
        ' document order. Each combines names from the IED section with address data from
        ' ExtractAddressConfiguration.
        Dim nReturnServers(-1) As cSNTPServer
        Dim nClockEnabledAPs As XPathNodeIterator
        Dim nAPNdx As Integer

        ' XPath compares the attribute text literally, so clock="True" or clock="1" does not
        ' select an access point.
        nClockEnabledAPs = m_Navigator.Select(AppendNamespace("./SCL/IED/AccessPoint[@clock=""true""]"), m_NamepaceManager)
        ' Resizing the zero-length array to Count - 1 gives Count slots; with no clock access
        ' points the bound is -1 and the array stays empty.
        ReDim Preserve nReturnServers(nClockEnabledAPs.Count - 1)
        nAPNdx = 0
        For Each nAPNode As XPathNavigator In nClockEnabledAPs
            nReturnServers(nAPNdx) = New cSNTPServer()
            With nReturnServers(nAPNdx)
                Dim nIEDNode As XPathNavigator
                .APName = nAPNode.GetAttribute("name", "")
                ' The parent of an AccessPoint is its IED, whose name is needed for the address
                ' lookup below.
                nIEDNode = nAPNode.SelectSingleNode("..", m_NamepaceManager)
                If nIEDNode IsNot Nothing Then
                    .IEDName = nIEDNode.GetAttribute("name", "")
                End If
                ' Connection state, IP address and subnetwork name are copied from the address
                ' configuration found for this IED and access-point pair.
                Dim nAP As cEthConfiguration = ExtractAddressConfiguration(.IEDName, .APName)
                .Connected = nAP.Connected
                .IPAddress = nAP.IPAddress
                .SubNetworkName = nAP.SubNetWorkName
            End With
            nAPNdx += 1
        Next

        Return nReturnServers
    End Function


    'SomeFunctions applicable only to 61850-6 configuration workflow
    Public Function ExtractGooseControlBlocks(IEDName As String, APName As String) As cGooseControlBlock()
        ' Returns one cGooseControlBlock per GSEControl under the LN0 of any LDevice of the named
        ' IED and access point, in document order. The result is a zero-length array if there are
        ' none.
        Dim nReturnGCBs(-1) As cGooseControlBlock
        Dim nGSEControlNodes As XPathNodeIterator
        Dim nGCBNdx As Integer
        Dim nCurEdition As IEC_Edition


        nGSEControlNodes = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]" &
                                                        "/AccessPoint[@name=""" & APName & """]" &
                                                        "/Server/LDevice/LN0/GSEControl"), m_NamepaceManager)
        ' The array is sized once from the node count, and nGCBNdx fills it in the same order the
        ' iterator yields the nodes.
        ReDim Preserve nReturnGCBs(nGSEControlNodes.Count - 1)
        nGCBNdx = 0
        ' The edition is read once before the loop, since every block comes from the same
        ' document.
        nCurEdition = Get_IEC_Edition()
        For Each nGSEControlNode As XPathNavigator In nGSEControlNodes
            nReturnGCBs(nGCBNdx) = New cGooseControlBlock()
            With nReturnGCBs(nGCBNdx)
                Dim nLN0Node As XPathNavigator
                Dim nLDeviceNode As XPathNavigator

                .Name = nGSEControlNode.GetAttribute("name", "")
                .Desc = nGSEControlNode.GetAttribute("desc", "")
                .DataSet = nGSEControlNode.GetAttribute("datSet", "")
                .ConfRev = nGSEControlNode.GetAttribute("confRev", "")
                .Type = nGSEControlNode.GetAttribute("type", "") ' goose or gooseEx
                .GoID = nGSEControlNode.GetAttribute("appID", "")

                ' For Edition 1 documents, oriName, oriGoID and fixedOffs are skipped, so those
                ' fields stay unassigned.
                If nCurEdition <> IEC_Edition.Edition_1 Then
                    Dim nPrivateNode As XPathNavigator
                    nPrivateNode = nGSEControlNode.SelectSingleNode(AppendNamespace("./Private[@type=""oriName""]"), m_NamepaceManager)
                    If nPrivateNode IsNot Nothing Then
                        .OriName = nPrivateNode.Value
                    End If

                    nPrivateNode = nGSEControlNode.SelectSingleNode(AppendNamespace("./Private[@type=""oriGoID""]"), m_NamepaceManager)
                    If nPrivateNode IsNot Nothing Then
                        .OriGoID = nPrivateNode.Value
                    End If

                    ' fixedOffs is copied as raw text; an absent attribute gives an empty string.
                    .fixedOffs = nGSEControlNode.GetAttribute("fixedOffs", "")
                End If

                ' The parent of a GSEControl is its LN0, whose prefix, lnClass and inst make up
                ' LNName.
                nLN0Node = nGSEControlNode.SelectSingleNode("..", m_NamepaceManager)
                .LNName.Prefix = nLN0Node.GetAttribute("prefix", "")
                .LNName.lnClass = nLN0Node.GetAttribute("lnClass", "")
                .LNName.Inst = nLN0Node.GetAttribute("inst", "")
                ' An LN0 without lnClass is given "LLN0", so LNName.lnClass is never empty for
                ' these blocks.
                If String.IsNullOrEmpty(.LNName.lnClass) Then
                    .LNName.lnClass = "LLN0"
                End If

                ' Two levels up from the GSEControl is the LDevice, whose inst names the logical
                ' device that owns the block.
                nLDeviceNode = nGSEControlNode.SelectSingleNode("../..", m_NamepaceManager)
                .LDName.Inst = nLDeviceNode.GetAttribute("inst", "")

                'fix for #98993
                'GCBs created from an IID file without a confRev value default to confRev = 1.
                'Where such a GCB has no data set, confRev is reset to 0.
                Dim nConfRevValue As Double
                ' confRev="1" with datSet="" becomes "0", and so does "1.0", which also parses to
                ' 1. confRev="2", or any block with a data set, is unchanged. An empty confRev
                ' fails TryParse and stays empty.
                If Double.TryParse(.ConfRev, nConfRevValue) AndAlso nConfRevValue = 1 AndAlso String.IsNullOrEmpty(.DataSet) Then
                    .ConfRev = CStr(0)
                End If
            End With

            nGCBNdx += 1
        Next

        Return nReturnGCBs
    End Function

    ''' <summary>
    ''' FunctionAdded for FENNOZA S1 Studio Version 5.00 or above For #155305
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    Public Function Get_GooseControlBlock_support(ByVal IEDName As String, ByVal APName As String) As Boolean
        Dim nCBList As cGooseControlBlock() = New cGooseControlBlock(-1) {}
        Dim nNodeList As XPathNodeIterator
        'For UpGrading the old Isd file to new S1 studio IED we are checking the count if the count is >0 then we are send back the response as true else False.
        '<GSEControl name="xCBGO" desc="Goose Control Block" datSet="Protection_A" confRev="1" type="GOOSE" appID="IEDName_Default_xCBGO">
        nNodeList = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]" &
                                                       "/AccessPoint[@name=""" & APName & """]" &
                                                       "/Server/LDevice/LN0/GSEControl"), m_NamepaceManager)

        ' True when at least one GSEControl exists under LN0 of any LDevice for this pair, using
        ' the same path as ExtractGooseControlBlocks, but no block objects are built.
        Return CBool(IIf(nNodeList.Count > 0, True, False))
    End Function

    ''' <summary>
    ''' Performs the same extraction as ExtractGooseControlBlocks, restricted to GSEControl elements
    ''' whose datSet equals DataSetName. The edition-dependent oriName, oriGoID and fixedOffs fields
    ''' are not read.
    ''' </summary>
    Public Function ExtractGooseControlBlocksByDataSetName(IEDName As String, APName As String, DataSetName As String) As cGooseControlBlock()
        Dim nReturnGCBs(-1) As cGooseControlBlock
        Dim nGSEControlNodes As XPathNodeIterator
        Dim nGCBNdx As Integer

        ' Elements without a datSet attribute never match, even for an empty DataSetName, because
        ' the predicate needs an existing attribute to compare.
        nGSEControlNodes = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]" &
                                                        "/AccessPoint[@name=""" & APName & """]" &
                                                        "/Server/LDevice/LN0/GSEControl[@datSet=""" & DataSetName & """]"), m_NamepaceManager)
        ReDim Preserve nReturnGCBs(nGSEControlNodes.Count - 1)
        nGCBNdx = 0
        For Each nGSEControlNode As XPathNavigator In nGSEControlNodes
            nReturnGCBs(nGCBNdx) = New cGooseControlBlock()
            With nReturnGCBs(nGCBNdx)
                Dim nLN0Node As XPathNavigator
                Dim nLDeviceNode As XPathNavigator

                .Name = nGSEControlNode.GetAttribute("name", "")
                .Desc = nGSEControlNode.GetAttribute("desc", "")
                .DataSet = nGSEControlNode.GetAttribute("datSet", "")
                .ConfRev = nGSEControlNode.GetAttribute("confRev", "")
                .Type = nGSEControlNode.GetAttribute("type", "") ' goose or gooseEx
                .GoID = nGSEControlNode.GetAttribute("appID", "")

                nLN0Node = nGSEControlNode.SelectSingleNode("..", m_NamepaceManager)
                .LNName.Prefix = nLN0Node.GetAttribute("prefix", "")
                .LNName.lnClass = nLN0Node.GetAttribute("lnClass", "")
                .LNName.Inst = nLN0Node.GetAttribute("inst", "")
                If String.IsNullOrEmpty(.LNName.lnClass) Then
                    .LNName.lnClass = "LLN0"
                End If

                nLDeviceNode = nGSEControlNode.SelectSingleNode("../..", m_NamepaceManager)
                .LDName.Inst = nLDeviceNode.GetAttribute("inst", "")

                'fix for #98993 (see comment in ExtractGooseControlBlocks for explanation)
                Dim nConfRevValue As Double
                ' Because of the datSet filter, this reset can only fire when DataSetName is empty
                ' and the element carries datSet="". For example, confRev="1" then becomes "0".
                If Double.TryParse(.ConfRev, nConfRevValue) AndAlso nConfRevValue = 1 AndAlso String.IsNullOrEmpty(.DataSet) Then
                    .ConfRev = CStr(0)
                End If
            End With

            nGCBNdx += 1
        Next

        Return nReturnGCBs
    End Function

    ''' <summary>
    ''' Builds one cExternalBoundSignal per signal name listed in a BindableSignals private on an
    ''' LN0 or LN of the named IED and access point. Each private contributes its logical device and
    ''' node names and its binding type, and every name gets its functional constraint from
    ''' GetDataElementFC.
    ''' </summary>
    Public Function IEDSupportedExternalSignals(IEDName As String, APName As String) As cExternalBoundSignal()
        '<Private type="FennoZa-BindableSignals">[Sig1], [Sig2] </Private>
        '<Private type="FennoZa-BindableType">fbd</Private>
        Dim nExtRefList(-1) As cExternalBoundSignal
        Dim nNodeList As XPathNodeIterator
        ' nSignalIndex runs across all privates, so names from later privates land after earlier
        ' ones in the growing array.
        Dim nSignalIndex As Integer

        nSignalIndex = 0

        'matches - '<Private type="FennoZa-BindableSignals" >DIL1, DIL2, DIL3, DIL4, DIL5, DIL6, DIL7, DIL8, DIL9</Private>
        nNodeList = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]" &
                                                       "/AccessPoint[@name=""" & APName & """]" &
                                                       "/Server/LDevice/LN0/Private[@type=""FennoZa-BindableSignals""]" &
                                                       " | ./SCL/IED[@name=""" & IEDName & """]" &
                                                        "/AccessPoint[@name=""" & APName & """]" &
                                                        "/Server/LDevice/LN/Private[@type=""FennoZa-BindableSignals""]"), m_NamepaceManager)

        ' The union returns its nodes in document order, so LN0 and LN privates are processed in
        ' the order they appear in the file.
        For Each lnode As XPathNavigator In nNodeList
            Dim l_binding_type As String = BINDING_TYPE_DEFAULT
            Dim l_lnDeviceInstAttr As XPathNavigator
            Dim nDoNameMatches As MatchCollection
            Dim L_prefix As String
            Dim L_lnClass As String
            Dim L_lnInst As String
            Dim L_ldInst As String
            Dim L_FennoZaBindableType As XPathNavigator

            ' The private's parent is the LN0 or LN element that the listed signals belong to.
            l_lnDeviceInstAttr = lnode.SelectSingleNode("..", m_NamepaceManager)

            L_prefix = l_lnDeviceInstAttr.GetAttribute("prefix", "")
            L_lnClass = l_lnDeviceInstAttr.GetAttribute("lnClass", "")
            L_lnInst = l_lnDeviceInstAttr.GetAttribute("inst", "")

            ' Only an LN0 receives the "LLN0" default; an LN without lnClass keeps an empty class.
            If l_lnDeviceInstAttr.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(L_lnClass) Then '<private tag for FENNOZA
                L_lnClass = "LLN0"
            End If

            ' Two levels up is the LDevice, whose inst is shared by every name taken from this
            ' private.
            L_ldInst = lnode.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", "")
            ' The binding type comes from a sibling private on the same logical node; without it,
            ' BINDING_TYPE_DEFAULT stays in place.
            L_FennoZaBindableType = l_lnDeviceInstAttr.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-BindableType""]"), m_NamepaceManager)
            If L_FennoZaBindableType IsNot Nothing Then
                l_binding_type = L_FennoZaBindableType.Value
            End If

            ' Spaces, brackets and any other characters except letters, digits, dots and commas
            ' are removed first, and a name is then taken when a comma or the end of the text
            ' follows it. For example "[Sig1], [Sig2] " becomes "Sig1,Sig2" and yields Sig1 and
            ' Sig2, whether or not the list ends with a comma.
            nDoNameMatches = Regex.Matches(Regex.Replace(lnode.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,|$)")
            ' The array grows by this private's match count and keeps earlier entries. For
            ' example, three names and then two names give lengths 3 and then 5, with nSignalIndex
            ' at the next free slot.
            System.Array.Resize(nExtRefList, nExtRefList.GetLength(0) + nDoNameMatches.Count)

            For Each nDoName As Match In nDoNameMatches
                nExtRefList(nSignalIndex) = New cExternalBoundSignal
                nExtRefList(nSignalIndex).Binding_type = l_binding_type
                nExtRefList(nSignalIndex).LDName.Inst = L_ldInst
                nExtRefList(nSignalIndex).LNName.Prefix = L_prefix
                nExtRefList(nSignalIndex).LNName.lnClass = L_lnClass
                nExtRefList(nSignalIndex).LNName.Inst = L_lnInst
                ' The cleaned signal name, for example "Sig1", is stored as the internal address
                ' and used as the DOName in the path below.
                nExtRefList(nSignalIndex).ExtRef.InternalAddress = nDoName.Value
                ' GetDataElementFC receives the IED name and a cPath built from this entry's LD
                ' and LN plus the signal name.
                nExtRefList(nSignalIndex).ExtRef.InternalAddress_FC = GetDataElementFC(IEDName, New cPath() With {.LD = nExtRefList(nSignalIndex).LDName,
                                                                                                              .LN = nExtRefList(nSignalIndex).LNName,
                                                                                                              .DOName = nDoName.Value})
                nSignalIndex += 1
            Next
        Next

        Return nExtRefList
    End Function

    ''' <summary>
    ''' Reads the XPathItem that the enumerator currently points at, so MoveNext must already have
    ''' returned True. Text matching xPattern is removed from its value and the rest is matched
    ''' against Pattern.
    ''' </summary>
    Private Function ExtractValuesFromPrivateArrayType(ByRef Enumerator As IEnumerator,
                                                       ByVal Pattern As String,
                                                       ByVal xPattern As String,
                                                       ByVal TypeName As String,
                                                       ByVal minCount As Integer) As MatchCollection
        Dim nMatches As MatchCollection

        nMatches = Regex.Matches(Regex.Replace(CType(Enumerator.Current, XPathItem).Value, xPattern, ""),
                                 Pattern)
        ' Fewer than minCount matches throws, with %s1 in the resource message replaced by the
        ' match count and %s2 by TypeName. For example, minCount 2 with one match puts "1" into
        ' the message.
        If (nMatches.Count < minCount) Then Throw New Exception(My.Resources.Resources.ERROR_INVALID_PRIVATE_TYPE.Replace("%s1", CStr(nMatches.Count)).Replace("%s2", TypeName))
        Return nMatches
    End Function
End Class
