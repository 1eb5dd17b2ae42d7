' Holds the communication settings of a device as serializable data classes, with two Ethernet
' interfaces described side by side. cCommsConfig is filled from configuration objects through its
' Copy methods: base addresses, VLANs and port-assignment entries. Its two Serialize methods then
' flatten that state into XML fragments, with interface 1 before interface 2. cService and cSignal
' describe published control blocks and received signals, and they derive their SCL and MMS path
' strings by splitting or joining backslash-separated names. The remaining classes hold datasets,
' SNTP, report trigger and option flags, and report clients. Most classes derive from cDeepCopy
' and clone themselves through CreateDeepClone.
Imports System.IO
Imports MCLLib.SCL_DATA_MODEL.SCL_Processor3_1
Imports SCLLib

<Serializable()> _
Partial Public Class cPortAssignmentPresent
    Inherits cDeepCopy
    Implements ICloneable
    ''' <summary>
    ''' One port-assignment entry, copied field by field from a cPortAssignmentsPresentation by
    ''' cCommsConfig.CopyPortAssignmentsPresentations.
    ''' </summary>
    Public Name As String
    Public CommDetail As String
    Public MaxOccurs As String
    Public MinOccurs As String
    Public Ports As Integer()

    Public Sub New()
        Name = String.Empty
        CommDetail = String.Empty
        MaxOccurs = String.Empty
        MinOccurs = String.Empty
        ' ReDim to -1 leaves Ports as a zero-length array rather than Nothing, so callers can read
        ' Length without a null check.
        ReDim Ports(-1)
    End Sub

    ''' <summary>
    ''' Delegates to the base class's CreateDeepClone; every class here that implements ICloneable
    ''' does the same.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

''' <summary>
''' IED subnetwork and addresses
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Partial Public Class cCommsConfig
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>
    ''' Access point name
    ''' </summary>
    ''' <remarks></remarks>
    Public APName As String
    ''' <summary>
    ''' Subnetwork name for communications ethernet card 1
    ''' </summary>
    ''' <remarks></remarks>
    Public Subnetwork_name As String
    ''' <summary>
    ''' Subnetwork name for communications ethernet card 2
    ''' </summary>
    ''' <remarks></remarks>
    Public SubNet2Name As String
    ''' <summary>
    ''' IED Ethernet 1 addresseds
    ''' </summary>
    ''' <remarks></remarks>
    Public Addresses As cAddress
    ''' <summary>
    ''' IED Ethernet 1  VLANs configs
    ''' </summary>
    Public VLANsConfigs() As cVLANConfig
    ''' <summary>
    ''' IED Ethernet 2 addresseds
    ''' </summary>
    ''' <remarks></remarks>
    Public AddrEth2 As cAddress
    ''' <summary>
    ''' IED Ethernet 2  VLANs configs
    ''' </summary>
    Public VLANsEth2Configs() As cVLANConfig

    ''' <summary>
    ''' Written unchanged into the Configured flag of the XML that SerializeVLANsConfig produces.
    ''' </summary>
    Public VLANsConfigured As Boolean

    ''' <summary>
    ''' Written unchanged into the Configured flag of the XML that SerializePortAssignmentsConfig
    ''' produces.
    ''' </summary>
    Public PortAssignmentConfigured As Boolean
    ''' <summary>
    ''' IED port assignement
    ''' </summary>
    ''' <remarks></remarks>
    Public PortAssignmentPresentations() As cPortAssignmentPresent

    ''' <summary>
    ''' The media defaults to FOC but counts as absent until DefaultMedia is assigned.
    ''' </summary>
    Private m_DefaultMedia As MediaType = MediaType.FOC
    Private m_DefaultMediaPresent As Boolean = False

    ''' <summary>
    ''' MMS Timeout in second
    ''' </summary>
    Public Timeout As UInt32 = 900

    ''' <summary>
    ''' TCP connection KeepAlive in minutes
    ''' </summary>
    Public TCPKeepAlive As UInt32 = 5

    ''' <summary>
    ''' IED Ethernet ports default media type
    ''' </summary>
    Public Property DefaultMedia As MediaType
        Set(ByVal value As MediaType)
            ' Any assignment, even of the default FOC, also marks the media as present.
            m_DefaultMedia = value
            m_DefaultMediaPresent = True
        End Set
        Get
            Return m_DefaultMedia
        End Get
    End Property

    Public Property DefaultMedia_Present As Boolean
        Set(ByVal value As Boolean)
            ' Clearing the flag leaves m_DefaultMedia as it was, so setting the flag back to True
            ' exposes the last assigned media again.
            m_DefaultMediaPresent = value
        End Set
        Get
            Return m_DefaultMediaPresent
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function

    ''' <summary>
    ''' Every array starts zero-length and both addresses start as new objects, because the
    ''' Serialize methods read Length and the address fields without checking for Nothing.
    ''' </summary>
    Public Sub New()
        APName = String.Empty
        Subnetwork_name = String.Empty
        SubNet2Name = String.Empty
        Addresses = New cAddress
        ReDim VLANsConfigs(-1)

        AddrEth2 = New cAddress
        ReDim VLANsEth2Configs(-1)

        ReDim PortAssignmentPresentations(-1)

    End Sub

    ''' <summary>
    ''' Overwrites only those Ethernet 1 address strings that are non-empty in the source, so blank
    ''' input keeps earlier values. Unlike CopyEth2, this method does not touch the subnetwork name.
    ''' </summary>
    Public Sub CopyEth1(EthAddr As cEthConfiguration)
        If (Not String.IsNullOrEmpty(EthAddr.IPAddress)) Then
            Addresses.IPAddress = EthAddr.IPAddress
        End If
        If (Not String.IsNullOrEmpty(EthAddr.SubNetMask)) Then
            Addresses.SubNetMask = EthAddr.SubNetMask
        End If
        If (Not String.IsNullOrEmpty(EthAddr.Gateway)) Then
            Addresses.Gateway = EthAddr.Gateway
        End If
        ' The port list is assigned even when it is Nothing or empty. Arrays are reference types,
        ' so Addresses then shares the source's array instead of holding a copy.
        Addresses.PortsAssigned = EthAddr.Ports
    End Sub

    ''' <summary>
    ''' Same rules as CopyEth1, applied to the Ethernet 2 address, and it also takes the subnetwork
    ''' name into SubNet2Name when that name is non-empty.
    ''' </summary>
    Public Sub CopyEth2(EthAddr As cEthConfiguration)
        If (Not String.IsNullOrEmpty(EthAddr.SubNetWorkName)) Then
            SubNet2Name = EthAddr.SubNetWorkName
        End If
        If (Not String.IsNullOrEmpty(EthAddr.IPAddress)) Then
            AddrEth2.IPAddress = EthAddr.IPAddress
        End If
        If (Not String.IsNullOrEmpty(EthAddr.SubNetMask)) Then
            AddrEth2.SubNetMask = EthAddr.SubNetMask
        End If
        If (Not String.IsNullOrEmpty(EthAddr.Gateway)) Then
            AddrEth2.Gateway = EthAddr.Gateway
        End If
        AddrEth2.PortsAssigned = EthAddr.Ports
    End Sub

    ''' <summary>
    ''' Replaces the Ethernet 1 VLAN list with one cVLANConfig per input entry, in input order.
    ''' Nothing leaves the current list untouched, while an empty array empties it.
    ''' </summary>
    Public Sub CopyVLANsEth1(ByVal VLANsConfigs() As cVLANConfiguration)
        If (VLANsConfigs IsNot Nothing) Then
            ' Me. is needed here because the parameter has the same name as the field it replaces.
            ReDim Me.VLANsConfigs(VLANsConfigs.Length - 1)
            Dim index As Integer = 0
            For Each VLAN As cVLANConfiguration In VLANsConfigs
                Me.VLANsConfigs(index) = New cVLANConfig
                Me.VLANsConfigs(index).VLANName = VLAN.VLANName
                ' The id is parsed as hexadecimal, so "00A" becomes 10 and "FFF" becomes 4095.
                ' Text that is not hexadecimal makes Convert throw.
                Me.VLANsConfigs(index).VLANId = Convert.ToUInt32(VLAN.VLANId, 16)
                Me.VLANsConfigs(index).IPAddress = VLAN.IPAddress
                Me.VLANsConfigs(index).SubNetMask = VLAN.SubNetMask
                Me.VLANsConfigs(index).Gateway = VLAN.Gateway
                Me.VLANsConfigs(index).PortsAssigned = VLAN.Ports
                index += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirrors CopyVLANsEth1 for the Ethernet 2 list. The parameter still shadows the Ethernet 1
    ''' field name, but this method writes only VLANsEth2Configs.
    ''' </summary>
    Public Sub CopyVLANsEth2(ByVal VLANsConfigs() As cVLANConfiguration)
        If (VLANsConfigs IsNot Nothing) Then
            ReDim VLANsEth2Configs(VLANsConfigs.Length - 1)
            Dim index As Integer = 0
            For Each VLAN As cVLANConfiguration In VLANsConfigs
                VLANsEth2Configs(index) = New cVLANConfig
                VLANsEth2Configs(index).VLANName = VLAN.VLANName
                VLANsEth2Configs(index).VLANId = Convert.ToUInt32(VLAN.VLANId, 16)
                VLANsEth2Configs(index).IPAddress = VLAN.IPAddress
                VLANsEth2Configs(index).SubNetMask = VLAN.SubNetMask
                VLANsEth2Configs(index).Gateway = VLAN.Gateway
                VLANsEth2Configs(index).PortsAssigned = VLAN.Ports
                index += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces the port-assignment list one entry at a time. Nothing leaves the current list
    ''' untouched, while an empty array empties it.
    ''' </summary>
    Public Sub CopyPortAssignmentsPresentations(ByVal portAssignmentsPresent() As cPortAssignmentsPresentation)
        If (portAssignmentsPresent IsNot Nothing) Then
            ReDim PortAssignmentPresentations(portAssignmentsPresent.Length - 1)
            Dim index As Integer = 0
            For Each portAssign As cPortAssignmentsPresentation In portAssignmentsPresent
                PortAssignmentPresentations(index) = New cPortAssignmentPresent
                PortAssignmentPresentations(index).CommDetail = portAssign.CommDetail
                PortAssignmentPresentations(index).MaxOccurs = portAssign.MaxOccurs
                PortAssignmentPresentations(index).MinOccurs = portAssign.MinOccurs
                PortAssignmentPresentations(index).Name = portAssign.Name
                ' Assigns the same port array the source holds, without copying it.
                PortAssignmentPresentations(index).Ports = portAssign.Ports
                index += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds one flat VLAN list from both interfaces, with Ethernet 1 entries first and Interface
    ''' set to 1 or 2, and returns it as an XML fragment.
    ''' </summary>
    Public Function SerializeVLANsConfig() As String
        Dim result As String
        Dim newVLANsConfig As New tPrivateSupportedVLANs()
        newVLANsConfig.Configured = Me.VLANsConfigured
        ' The output has one slot per VLAN across both lists. With 2 Ethernet 1 VLANs and 1
        ' Ethernet 2 VLAN, ReDim to 2 + 1 - 1 gives slots 0 to 2.
        ReDim newVLANsConfig.VLANs(Me.VLANsConfigs.Length + Me.VLANsEth2Configs.Length - 1)

        For i As Integer = 0 To Me.VLANsConfigs.Length - 1
            ' A Nothing entry leaves its slot Nothing, so positions in the output still match
            ' positions in the source lists.
            If (Me.VLANsConfigs(i) IsNot Nothing) Then

                ' The id is written back as hexadecimal padded to three digits, so 10 becomes
                ' "00A" and 4095 becomes "FFF". This round-trips the parsing done in
                ' CopyVLANsEth1.
                newVLANsConfig.VLANs(i) = New tPrivateVLAN With {
                    .VlanId = Hex(Me.VLANsConfigs(i).VLANId).PadLeft(3, "0"c),
                    .VlanName = Me.VLANsConfigs(i).VLANName,
                    .IpAddress = Me.VLANsConfigs(i).IPAddress,
                    .SubnetMask = Me.VLANsConfigs(i).SubNetMask,
                    .Gateway = Me.VLANsConfigs(i).Gateway,
                    .Interface = 1
                }
            End If
        Next

        ' The second loop continues from where the first stopped. Subtracting the Ethernet 1 count
        ' maps each output index back to an Ethernet 2 index, so with 2 and 1 entries, output slot
        ' 2 reads Ethernet 2 entry 0.
        For i As Integer = Me.VLANsConfigs.Length To Me.VLANsConfigs.Length + Me.VLANsEth2Configs.Length - 1
            If (Me.VLANsEth2Configs(i - Me.VLANsConfigs.Length) IsNot Nothing) Then
                newVLANsConfig.VLANs(i) = New tPrivateVLAN With {
                    .VlanId = Hex(Me.VLANsEth2Configs(i - Me.VLANsConfigs.Length).VLANId).PadLeft(3, "0"c),
                    .VlanName = Me.VLANsEth2Configs(i - Me.VLANsConfigs.Length).VLANName,
                    .IpAddress = Me.VLANsEth2Configs(i - Me.VLANsConfigs.Length).IPAddress,
                    .SubnetMask = Me.VLANsEth2Configs(i - Me.VLANsConfigs.Length).SubNetMask,
                    .Gateway = Me.VLANsEth2Configs(i - Me.VLANsConfigs.Length).Gateway,
                    .Interface = 2
                }
            End If
        Next

        ' OmitXmlDeclaration drops the "<?xml ...?>" header, so the result can be embedded as a
        ' fragment inside another XML document.
        Using sw As New StringWriter()
            Dim settings = New Xml.XmlWriterSettings With {
                .OmitXmlDeclaration = True
            }

            Using writer = Xml.XmlWriter.Create(sw, settings)
                Dim ser As New Xml.Serialization.XmlSerializer(newVLANsConfig.GetType())
                Dim ns = New Xml.Serialization.XmlSerializerNamespaces()
                ' Binds the serialized elements to the "FennoZa" prefix instead of a prefix chosen
                ' by the serializer.
                ns.Add("FennoZa", "http://www.zallanex-electric.com/FennoZa/XMLSchema")
                ser.Serialize(writer, newVLANsConfig, ns)

                result = sw.ToString()
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Emits port assignments in a fixed order: the Ethernet 1 base address, then the Ethernet 2
    ''' base address, then each Ethernet 1 VLAN, then each Ethernet 2 VLAN. Any entry without ports
    ''' is left out.
    ''' </summary>
    Public Function SerializePortAssignmentsConfig() As String
        Dim result As String
        Dim newPortAssignmentConfig As New tPrivatePortAssignments()
        newPortAssignmentConfig.Configured = PortAssignmentConfigured

        Dim addrs As New List(Of tPrivateAddress)
        If (Addresses IsNot Nothing) Then
            ' Base addresses carry VlanId "0", which sets them apart from VLAN entries, whose ids
            ' are three hex digits.
            Dim addr As New tPrivateAddress With {
                .Interface = 1,
                .VlanId = CStr(0),
                .Ports = GetPorts(Addresses.PortsAssigned)
            }
            ' GetPorts never returns Nothing, so in practice the length test decides whether an
            ' address with no assigned ports is skipped.
            If (addr.Ports IsNot Nothing AndAlso addr.Ports.Length > 0) Then
                addrs.Add(addr)
            End If
        End If

        If (AddrEth2 IsNot Nothing) Then
            Dim addr As New tPrivateAddress With {
                .Interface = 2,
                .VlanId = CStr(0),
                .Ports = GetPorts(AddrEth2.PortsAssigned)
            }
            If (addr.Ports IsNot Nothing AndAlso addr.Ports.Length > 0) Then
                addrs.Add(addr)
            End If
        End If

        For i As Integer = 0 To Me.VLANsConfigs.Length - 1
            If (Me.VLANsConfigs(i) IsNot Nothing) Then

                ' VLAN ids use the same three-digit hex form as SerializeVLANsConfig, so entries
                ' in the two XML outputs can be matched by id.
                Dim addr As New tPrivateAddress With {
                    .Interface = 1,
                    .VlanId = Hex(Me.VLANsConfigs(i).VLANId).PadLeft(3, "0"c),
                    .Ports = GetPorts(VLANsConfigs(i).PortsAssigned)
                }
                If (addr.Ports IsNot Nothing AndAlso addr.Ports.Length > 0) Then
                    addrs.Add(addr)
                End If
            End If
        Next

        For i As Integer = 0 To Me.VLANsEth2Configs.Length - 1
            If (Me.VLANsEth2Configs(i) IsNot Nothing) Then

                Dim addr As New tPrivateAddress With {
                    .Interface = 2,
                    .VlanId = Hex(Me.VLANsEth2Configs(i).VLANId).PadLeft(3, "0"c),
                    .Ports = GetPorts(VLANsEth2Configs(i).PortsAssigned)
                }
                If (addr.Ports IsNot Nothing AndAlso addr.Ports.Length > 0) Then
                    addrs.Add(addr)
                End If
            End If
        Next

        ' The list is built first and converted to an array once, because skipped entries make the
        ' final count unknown until all four groups are processed.
        newPortAssignmentConfig.Addresses = addrs.ToArray()

        Using sw As New StringWriter()
            Dim settings = New Xml.XmlWriterSettings With {
                .OmitXmlDeclaration = True
            }

            Using writer = Xml.XmlWriter.Create(sw, settings)
                Dim ser As New Xml.Serialization.XmlSerializer(newPortAssignmentConfig.GetType())
                Dim ns = New Xml.Serialization.XmlSerializerNamespaces()
                ns.Add("FennoZa", "http://www.zallanex-electric.com/FennoZa/XMLSchema")
                ser.Serialize(writer, newPortAssignmentConfig, ns)

                result = sw.ToString()
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Turns port numbers into tPrivatePort elements with the same order and count. Nothing or an
    ''' empty array yields an empty array, never Nothing.
    ''' </summary>
    Private Function GetPorts(ByVal ports() As Integer) As tPrivatePort()
        Dim result As New List(Of tPrivatePort)
        If (ports IsNot Nothing) Then
            For i As Integer = 0 To ports.Length - 1
                Dim port As New tPrivatePort()
                ' CStr writes the number in decimal, so port 3 becomes the text "3".
                port.Text = CStr(ports(i))
                result.Add(port)
            Next
        End If
        Return result.ToArray()
    End Function
End Class

<Serializable()> _
Partial Public Class cSNTPServer
    Inherits cDeepCopy
    Implements ICloneable
    Public IPAddress As String
    Public SubNetwork As String
    Public IEDName As String
    Public APName As String

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function

    Public Sub New()
        IPAddress = "0.0.0.0"
        SubNetwork = String.Empty
        IEDName = String.Empty
        APName = String.Empty
    End Sub
End Class

<Serializable()> _
Partial Public Class cSNTPConfig
    Inherits cDeepCopy
    Implements ICloneable
    ''' <summary>
    ''' Starts with no servers, PollRate 64, all stratum levels accepted and Time_server off.
    ''' </summary>
    Public SNTPServers() As cSNTPServer
    Public PollRate As UInt32
    Public Accepted_stratum As enumSNTP_AcceptedStratum
    Public Time_server As Boolean

    Public Sub New()
        ReDim SNTPServers(-1)
        PollRate = 64
        Accepted_stratum = enumSNTP_AcceptedStratum.All_levels
        Time_server = False
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

''' <summary>
''' A published control block. It has one set of address settings per interface (the Ix1 and Ix2
''' fields), and its SCL path strings are derived from the backslash-separated GCBName.
''' </summary>
<Serializable()> _
Public Class cService
    Inherits cDeepCopy
    Implements ICloneable
    Public Type As eCommsService = eCommsService.GOOSE
    'Control Block Part
    ''' <summary>
    ''' Control Block Name
    ''' </summary>
    Public GCBName As String = String.Empty
    Public AppID As UInt32 = 0
    Public GoID As String = String.Empty
    ''' <summary>
    ''' Default value
    ''' </summary>
    Public MACAddress As String = "01-0C-CD-01-00-00"
    ''' <summary>
    ''' Dataset Ref
    ''' </summary>
    Public DataSet As String = String.Empty
    ''' <summary>
    ''' Configuration revision
    ''' </summary>
    Public ConfRev As UInt32 = 0
    Public VLANIdentifier As UInt32 = 0
    Public VLANPriority As UInt32 = 4
    ''' <summary>
    ''' Nullable so that "no value set" can be told apart from 0.
    ''' </summary>
    Public MinTime As Nullable(Of UInt32) = Nothing
    Public MaxTime As Nullable(Of UInt32) = Nothing
    Public Increment As UInt32 = 900
    Public FixedOffs_ed2 As Boolean = False
    Public bPublishIx1 As Boolean = True

    ''' <summary>
    ''' The second interface's address fields. They start with the same defaults as the first
    ''' interface and are filled by CopyIx2.
    ''' </summary>
    Public MACAddress2 As String = "01-0C-CD-01-00-00"
    Public AppID2 As UInt32 = 0
    Public VLANIdentifier2 As UInt32 = 0
    Public VLANPriority2 As UInt32 = 4
    Public bPublishIx2 As Boolean = True

    Public IsPBSignal As Boolean = False

    ''' <summary>
    ''' to know which config have to be copied by client to the server 
    ''' </summary>
    Public Name As String
    ''' <summary>
    ''' to display user in lists
    ''' </summary>
    Public OriName As String
    ''' <summary>
    ''' to check goid validity
    ''' </summary>
    ''' <remarks></remarks>
    Public OriGoID As String

    ''' <summary>
    ''' Left as Nothing until assigned. No member of this class reads it.
    ''' </summary>
    Public IEDName As cIEDName = Nothing

    ''' <summary>
    ''' GCBName is split on backslashes. For "LD1\LLN0\gcb01" this gives "LD1\LLN0". With fewer than
    ''' three parts the whole GCBName is returned, and any parts after the third are ignored.
    ''' </summary>
    Public ReadOnly Property SCL_ControlBlock_Location As String
        Get
            ' Precondition: GCBName must not be Nothing, because Split is called on it directly.
            ' The same holds for the other GCBName-derived properties.
            Dim strArray() As String = GCBName.Split("\"c)
            If (strArray.Length < 3) Then
                Return GCBName
            End If
            Return strArray(0) & "\" & strArray(1)
        End Get
    End Property

    ''' <summary>
    ''' Joins the first and third parts, so "LD1\LLN0\gcb01" gives "LD1\gcb01". The property is
    ''' declared without a type, so it returns Object.
    ''' </summary>
    Public ReadOnly Property SCL_Communications_ControlBlock_ref
        Get
            Dim strArray() As String = GCBName.Split("\"c)
            If (strArray.Length < 3) Then
                Return GCBName
            End If
            Return strArray(0) & "\" & strArray(2)
        End Get
    End Property

    ''' <summary>
    ''' Returns the third part, "gcb01" in the running example. Like the property above, it is
    ''' declared without a type and returns Object.
    ''' </summary>
    Public ReadOnly Property ControlBlock_Name
        Get
            Dim strArray() As String = GCBName.Split("\"c)
            If (strArray.Length < 3) Then
                Return GCBName
            End If
            Return strArray(2)
        End Get
    End Property

    ''' <summary>
    ''' The control block name, as the communication section's GSE names it (cbName).
    ''' </summary>
    Public ReadOnly Property MsgName As String
        Get
            ' CStr turns the Object returned by ControlBlock_Name into the String this property
            ' declares.
            Return CStr(ControlBlock_Name)
        End Get
    End Property

    ''' <summary>
    ''' The logical device instance (the first part of GCBName, the GSE's ldInst) as a number; 0
    ''' when it is not one.
    ''' </summary>
    Public ReadOnly Property Instance As UInt32
        Get
            Dim inst As UInt32 = 0
            ' TryParse leaves inst at 0 when the first part is not a plain unsigned number.
            ' "1\LLN0\gcb01" gives 1, while "LD1\LLN0\gcb01" gives 0.
            UInt32.TryParse(GCBName.Split("\"c)(0), inst)
            Return inst
        End Get
    End Property

    ''' <summary>
    ''' Replaces the third part with OriName, so "LD1\LLN0\gcb01" with OriName "Trip" gives
    ''' "LD1\LLN0\Trip". With fewer than three parts only OriName is returned.
    ''' </summary>
    Public ReadOnly Property SCL_OriName As String
        Get
            Dim strArray() As String = GCBName.Split("\"c)
            If (strArray.Length < 3) Then
                Return OriName
            End If
            Return strArray(0) & "\" & strArray(1) & "\" & OriName
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function

    ''' <summary>
    ''' Copies the first interface's GOOSE address, and only the fields that are non-empty in the
    ''' source. It does not change bPublishIx1.
    ''' </summary>
    Public Sub CopyIx1(ByVal Ix1Addr As cGooseAddressConfiguration)
        If (Not String.IsNullOrEmpty(Ix1Addr.MACAddress)) Then
            Me.MACAddress = Ix1Addr.MACAddress
        End If
        If (Not String.IsNullOrEmpty(Ix1Addr.AppID)) Then
            ' AppID and VLANIdentifier are hexadecimal text, so "3001" becomes 12289. Text that is
            ' not hexadecimal makes Convert throw.
            Me.AppID = Convert.ToUInt32(Ix1Addr.AppID, 16)
        End If
        If (Not String.IsNullOrEmpty(Ix1Addr.VLANIdentifier)) Then
            Me.VLANIdentifier = Convert.ToUInt32(Ix1Addr.VLANIdentifier, 16)
        End If
        If (Not String.IsNullOrEmpty(Ix1Addr.VLANPriority)) Then
            ' The priority is parsed as decimal, unlike the two fields above, so "4" becomes 4.
            Me.VLANPriority = Convert.ToUInt32(Ix1Addr.VLANPriority)
        End If
    End Sub

    Public Sub CopyIx2(ByVal Ix2Addr As cGooseAddressConfiguration)
        If (Not String.IsNullOrEmpty(Ix2Addr.MACAddress)) Then
            Me.MACAddress2 = Ix2Addr.MACAddress
        End If
        If (Not String.IsNullOrEmpty(Ix2Addr.AppID)) Then
            Me.AppID2 = Convert.ToUInt32(Ix2Addr.AppID, 16)
        End If
        If (Not String.IsNullOrEmpty(Ix2Addr.VLANIdentifier)) Then
            Me.VLANIdentifier2 = Convert.ToUInt32(Ix2Addr.VLANIdentifier, 16)
        End If
        If (Not String.IsNullOrEmpty(Ix2Addr.VLANPriority)) Then
            Me.VLANPriority2 = Convert.ToUInt32(Ix2Addr.VLANPriority)
        End If
        ' Unlike the address fields, the publish flag is always copied, whatever the source holds.
        Me.bPublishIx2 = Ix2Addr.bPublish
    End Sub

End Class

''' <summary>
''' Every part starts as Nothing, so a consumer has to treat each part as possibly absent.
''' </summary>
<Serializable()> _
Public Class cIEDName
    Public ApRef As String = Nothing
    Public LdInst As String = Nothing
    Public Prefix As String = Nothing
    Public LnClass As String = Nothing
    Public LnInst As String = Nothing
    Public Value As String = Nothing
End Class

<Serializable()> _
Public Class cPublishing
    Inherits cDeepCopy
    Implements ICloneable
    ''' <summary>
    ''' Starts with no services and with dataset configuration turned off.
    ''' </summary>
    Public Configurable_datasets As Boolean = False
    Public Services() As cService = {}

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

''' <summary>
''' A received signal: where it comes from (source path, control block ids, MAC) and where it lands
''' (the DestPath_ parts), plus its position in the dataset and how its value is tested.
''' </summary>
<Serializable()> _
Public Class cSignal
    Inherits cDeepCopy
    Implements ICloneable
    'Reception Part
    Public Const DEFAULT_MAC As String = "01-0C-CD-01-00-00"
    Public Type As eCommsService = eCommsService.GOOSE
    Public SrcPath As String = String.Empty

    Public AppID As UInt32 = 0
    Public GoID As String = String.Empty
    ''' <summary>
    ''' Control Block Name
    ''' </summary>
    Public GoName As String = String.Empty

    ''' <summary>
    ''' Default value
    ''' </summary>
    Public MACAddress As String = DEFAULT_MAC
    ''' <summary>
    ''' Dataset Ref
    ''' </summary>
    Public DataSet As String = String.Empty
    Public Multiplier As String = ""
    Public SIUnit As String = ""
    ''' <summary>
    ''' Configuration revision
    ''' </summary>
    Public ConfRev As UInt32 = 0
    Public Property Binding_type As eBindingType
        Set(ByVal value As eBindingType)
            m_Binding_type = value
            ' A UNIQUENESS_OF_CONTROL binding turns the default value to True only on the first
            ' assignment of Binding_type, and only if DefaultValue has not been set explicitly.
            ' Later assignments never change the default value.
            If Not m_Binding_type_Specified AndAlso value = eBindingType.UNIQUENESS_OF_CONTROL AndAlso Not m_DefaultValue_Specified Then
                Me.m_DefaultValue = enumDefaultValue.True
            End If
            m_Binding_type_Specified = True
        End Set
        Get
            Return m_Binding_type
        End Get
    End Property

    Private m_Binding_type As eBindingType = eBindingType.UNKNOWN
    Private m_Binding_type_Specified As Boolean = False
    Public DestPath_LD As String = String.Empty
    Public DestPath_LN As String = String.Empty
    Public DestPath_FC As String = String.Empty
    Public DestPath_DA As String = String.Empty
    ''' <summary>
    ''' index of data object in the dataset - 1 based
    ''' </summary>
    ''' <remarks></remarks>
    Public DataObjectIndex As UInt32 = 1
    ''' <summary>
    ''' index of data attribute in the DO - 1 based
    ''' </summary>
    ''' <remarks></remarks>
    Public DataAttributeIndex As UInt32 = 1
    Public QualObjectFlag As Boolean = False
    ''' <summary>
    ''' Index of quality object associate to signal in the dataset
    ''' </summary>
    ''' <remarks></remarks>
    Public QualObjectIndex As UInt32 = 0
    Public QualAttributeIndex As UInt32 = 0

    Public DataType As enumGSEBaseType = enumGSEBaseType.Unknown
    Public Expression As enumExpression = enumExpression.EQUAL
    Public TargetValue As Integer = 1
    Public Quality_mask As UInt32 = 0
    Public Property DefaultValue As enumDefaultValue
        Set(ByVal value As enumDefaultValue)
            m_DefaultValue = value
            m_DefaultValue_Specified = True
        End Set
        Get
            Return m_DefaultValue
        End Get
    End Property

    ''' <summary>
    ''' This field is public, so writing it directly bypasses the setter and does not mark the
    ''' default value as specified, which the Binding_type rule depends on.
    ''' </summary>
    Public m_DefaultValue As enumDefaultValue = enumDefaultValue.False
    Private m_DefaultValue_Specified As Boolean = False

    ''' <summary>
    ''' NonSerialized keeps this field out of runtime serialization of the signal.
    ''' </summary>
    <NonSerialized>
    Public SrcLDInst As String = String.Empty

    ''' <summary>
    ''' Joins the logical device, logical node and attribute with backslashes. The functional
    ''' constraint is left out.
    ''' </summary>
    Public ReadOnly Property DestPath As String
        Get
            Return DestPath_LD & "\" & DestPath_LN & "\" & DestPath_DA
        End Get
    End Property

    Public ReadOnly Property MMS_DestPath As String
        Get
            ' Includes the functional constraint and then turns every dot into "$". LD "LD1", LN
            ' "GGIO1", FC "ST" and DA "Ind1.stVal" give "LD1/GGIO1$ST$Ind1$stVal".
            Return (DestPath_LD & "/" & DestPath_LN & "$" & DestPath_FC & "$" & DestPath_DA).Replace(".", "$")
        End Get
    End Property

    Public ReadOnly Property SCL_LN_Location As String
        Get
            Return DestPath_LD & "\" & DestPath_LN
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

''' <summary>
''' Signals sorted into mapped, unmapped and invalid lists, each starting empty.
''' </summary>
<Serializable()> _
Public Class cExternalSignals
    Inherits cDeepCopy
    Implements ICloneable

    Public Mapped_signals() As cSignal = {}
    Public Unmapped_signals() As cSignal = {}
    ''' <summary>
    ''' Declared Friend, so this list is reachable only from inside this assembly, unlike the two
    ''' public lists.
    ''' </summary>
    Friend Invalid_signals() As cSignal = {}

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

''' <summary>
''' A dataset named by logical device, logical node and name, with its member references held as
''' strings in FCDA_Elements.
''' </summary>
<Serializable()> _
Public Class cDataset
    Inherits cDeepCopy
    Implements ICloneable
    Public Name As String = String.Empty
    Public LD_inst As String = String.Empty
    Public LN_inst As String = String.Empty
    Public FCDA_Elements() As String = {}
    'for MMS use only (not SCL)
    Public ReadOnly Property nAttrCount As UInt32
        Get
            ' An array set to Nothing counts as zero attributes instead of throwing.
            If FCDA_Elements IsNot Nothing Then
                Return CUInt(FCDA_Elements.Length)
            End If
            Return 0
        End Get
    End Property
    Public FcdaToDAMapList As Dictionary(Of String, UInt32) = New Dictionary(Of String, UInt32)

    Public ReadOnly Property SCL_Name As String
        Get
            ' For LD_inst "LD1", LN_inst "LLN0" and Name "DS1", this gives "LD1\LLN0\DS1". The MMS
            ' forms below give "LLN0$DS1" and "LD1/LLN0$DS1".
            Return LD_inst & "\" & LN_inst & "\" & Name
        End Get
    End Property

    Public ReadOnly Property MMS_Dataset_name As String
        Get
            Return LN_inst & "$" & Name
        End Get
    End Property

    Public ReadOnly Property Full_MMS_Dataset_name() As String
        Get
            Return LD_inst & "/" & LN_inst & "$" & Name
        End Get
    End Property

    Public ReadOnly Property SCL_Dataset_Location As String
        Get
            Return LD_inst & "\" & LN_inst
        End Get
    End Property

    ''' <summary>
    ''' True only when the dataset has at least one element and every element containing "/" has a
    ''' second part starting with "GosGGIO2". Elements without "/" do not affect the result, and an
    ''' empty dataset gives False.
    ''' </summary>
    Public ReadOnly Property IsProcessBusDataset As Boolean
        Get
            If nAttrCount > 0 Then
                For Each vElement As String In Me.FCDA_Elements
                    Dim tmp() As String = vElement.Split("/"c)
                    If tmp.Length > 1 AndAlso Not tmp(1).StartsWith("GosGGIO2") Then
                        Return False
                    End If
                Next
            Else
                Return False
            End If
            Return True
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

<Serializable()> _
Partial Public Class cDatasets
    Inherits cDeepCopy
    Implements ICloneable
    ''' <summary>
    ''' Declares whether datasets can be configured, together with the limits on dataset count and
    ''' total attributes. Definitions starts empty.
    ''' </summary>
    Public Are_configurable As Boolean = False
    Public Max_supported As Integer
    ''' <summary>
    ''' Maximum number of attributes in all Datasets
    ''' </summary>
    Public Max_Attributes As Integer
    Public Definitions() As cDataset = {}

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

<Serializable()> _
Partial Public Class cReport_Trig_ops
    Inherits cDeepCopy
    Implements ICloneable
    ''' <summary>
    ''' Each trigger is nullable, so it can be True, False or left unset.
    ''' </summary>
    Public Data_change As Nullable(Of Boolean)
    Public Quality_change As Nullable(Of Boolean)
    Public Data_update As Nullable(Of Boolean)
    Public Integrity_period As Nullable(Of Boolean)
    Public General_interrogation As Nullable(Of Boolean)

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

<Serializable()> _
Public Class cReport_Opt_fields
    Inherits cDeepCopy
    Implements ICloneable
    ''' <summary>
    ''' Each optional field is nullable, so "unset" stays distinct from "excluded".
    ''' </summary>
    Public Seq_num_included As Nullable(Of Boolean)
    Public Timestamp_included As Nullable(Of Boolean)
    Public Dataset_included As Nullable(Of Boolean)
    Public Reason_code_included As Nullable(Of Boolean)
    Public DataRef_included As Nullable(Of Boolean)
    Public EntryID_included As Nullable(Of Boolean)
    Public Config_revision_included As Nullable(Of Boolean)
    Public Buffer_overflow_included As Nullable(Of Boolean)

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function
End Class

<Serializable()> _
Partial Public Class cReport_ClientLN
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>
    ''' One report client logical node. It is built empty or converted from a cReportClientLN.
    ''' </summary>
    Public IEDName As String = String.Empty
    Public APRef As String = String.Empty
    Public LD_inst As String = String.Empty
    Public LN_prefix As String = String.Empty
    Public LN_class As String = String.Empty
    Public LN_inst As String = String.Empty
    Public Description As String = String.Empty
    Public Address As New cAddress

    Public ReadOnly Property ClientLN As String
        Get
            ' The prefix, class and instance are joined without separators, so "IED1", "LD1", "",
            ' "ITCI" and "1" give "IED1/LD1/ITCI1".
            Return IEDName & "/" & LD_inst & "/" & LN_prefix & LN_class & LN_inst
        End Get
    End Property

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ClientLN As cReportClientLN)
        Convert(ClientLN)
    End Sub

    ''' <summary>
    ''' Copies each field from the source and hands the address to cAddress.Convert. The source and
    ''' its Address must not be Nothing.
    ''' </summary>
    Public Sub Convert(ByVal ClientLN As cReportClientLN)
        Me.IEDName = ClientLN.IEDName
        Me.APRef = ClientLN.APRef
        Me.LD_inst = ClientLN.LD_inst
        Me.LN_class = ClientLN.LN_class
        Me.LN_prefix = ClientLN.LN_prefix
        Me.LN_inst = ClientLN.LN_inst
        Me.Description = ClientLN.Description
        Me.Address.Convert(ClientLN.Address)
    End Sub
End Class

<Serializable()> _
Partial Public Class cReport_RptEnabled_Ed2
    Inherits cDeepCopy
    Implements ICloneable

    ''' <summary>
    ''' Starts undefined, with Max 1 and no clients.
    ''' </summary>
    Public IsDefined As Boolean = False
    Public Max As UInt32 = 1
    Public ReportClients As New List(Of cReport_ClientLN)

    Public Function Clone() As Object Implements ICloneable.Clone
        Return CreateDeepClone()
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal RptEnb As cRptEnabled)
        Convert(RptEnb)
    End Sub

    Public Sub Convert(ByVal RptEnb As cRptEnabled)
        ' CUShort throws OverflowException if the source holds more than 65535 clients.
        Dim clientcount As UInt16 = CUShort(RptEnb.ReportClients.Length)
        Me.IsDefined = RptEnb.IsDefined
        Me.Max = RptEnb.Max

        ' Converted clients are appended to the list already held, which is not cleared first, so
        ' calling Convert twice on one object doubles the clients.
        If clientcount > 0 Then
            For Each ReptClient As cReportClientLN In RptEnb.ReportClients
                Me.ReportClients.Add(New cReport_ClientLN(ReptClient))
            Next
        End If
    End Sub
End Class
