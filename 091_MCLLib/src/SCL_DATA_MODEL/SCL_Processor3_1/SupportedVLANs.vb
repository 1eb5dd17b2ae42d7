' Maps a vendor-namespace SupportedVLANs XML element to objects through XmlSerializer attributes.
' The root holds a configured flag and a list of VLAN children placed directly under it. Each VLAN
' carries an integer interface number and string attributes for its ID, name and IP settings. The
' strings are copied as read, with no parsing or validation.
Imports System.Xml.Serialization

Namespace SCL_DATA_MODEL.SCL_Processor3_1
<XmlRoot("SupportedVLANs", Namespace:="http://www.vendor.example/XMLSchema")>
Public Class tPrivateSupportedVLANs
    Private p_attribute_configured As Boolean

    <XmlAttribute("configured")>
    Property Configured() As Boolean
        Get
            Return p_attribute_configured
        End Get
        Set(value As Boolean)
            p_attribute_configured = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty array so that a freshly constructed instance reports zero VLANs instead
    ''' of Nothing.
    ''' </summary>
    Private p_element_vlans() As tPrivateVLAN = {}
    ''' <summary>
    ''' Without an XmlArray wrapper, each VLAN element sits directly under SupportedVLANs.
    ''' </summary>
    <XmlElement("VLAN", Namespace:="http://www.vendor.example/XMLSchema")>
    Property VLANs() As tPrivateVLAN()
        Get
            Return p_element_vlans
        End Get
        Set(value As tPrivateVLAN())
            p_element_vlans = Value
        End Set
    End Property
End Class

Public Class tPrivateVLAN
    ''' <summary>
    ''' Text that does not parse as an integer makes deserialisation throw.
    ''' </summary>
    Private p_attibute_interface As Integer
    <XmlAttribute("interface")>
    Property [Interface]() As Integer
        Set(value As Integer)
            p_attibute_interface = value
        End Set
        Get
            Return p_attibute_interface
        End Get
    End Property
    ''' <summary>
    ''' Every string attribute in this class, from vlanId to gateway, is stored verbatim, and an
    ''' attribute absent from the XML leaves its property Nothing.
    ''' </summary>
    Private p_attibute_vlanId As String
    <XmlAttribute("vlanId")>
    Property VlanId() As String
        Set(value As String)
            p_attibute_vlanId = value
        End Set
        Get
            Return p_attibute_vlanId
        End Get
    End Property
    Private p_attibute_vlanName As String
    ''' <summary>
    ''' The XML attribute is called name, but it is exposed as VlanName.
    ''' </summary>
    <XmlAttribute("name")>
    Property VlanName() As String
        Set(value As String)
            p_attibute_vlanName = value
        End Set
        Get
            Return p_attibute_vlanName
        End Get
    End Property
    Private p_attibute_ipAddress As String
    ''' <summary>
    ''' The address, mask and gateway stay as strings, so any check that they form a valid IPv4
    ''' setting is left to the code that reads them.
    ''' </summary>
    <XmlAttribute("ipAddress")>
    Property IpAddress() As String
        Set(value As String)
            p_attibute_ipAddress = value
        End Set
        Get
            Return p_attibute_ipAddress
        End Get
    End Property
    Private p_attibute_subnetMask As String
    <XmlAttribute("subnetMask")>
    Property SubnetMask() As String
        Set(value As String)
            p_attibute_subnetMask = value
        End Set
        Get
            Return p_attibute_subnetMask
        End Get
    End Property
    Private p_attibute_gateway As String
    <XmlAttribute("gateway")>
    Property Gateway() As String
        Set(value As String)
            p_attibute_gateway = value
        End Set
        Get
            Return p_attibute_gateway
        End Get
    End Property
End Class
End Namespace
