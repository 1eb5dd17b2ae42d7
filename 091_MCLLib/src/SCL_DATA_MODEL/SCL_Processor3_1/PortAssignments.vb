' Maps a vendor-namespace PortAssignments XML element to objects through XmlSerializer attributes.
' The root carries a configured flag and repeated Address children. Each Address holds interface
' and vlanId attributes and repeated Port children, and each Port's text content becomes its Text
' property.
Imports System.Xml.Serialization

Namespace SCL_DATA_MODEL.SCL_Processor3_1
<XmlRoot("PortAssignments", Namespace:="http://www.vendor.example/XMLSchema")>
Public Class tPrivatePortAssignments
    Private p_attibute_configured As Boolean
    ''' <summary>
    ''' A newly constructed instance holds an empty array rather than Nothing, so callers can read
    ''' Addresses.Length without a null check.
    ''' </summary>
    Private p_element_addresses() As tPrivateAddress = {}

    <XmlAttribute("configured")>
    Property Configured() As Boolean
        Set(value As Boolean)
            p_attibute_configured = value
        End Set
        Get
            Return p_attibute_configured
        End Get
    End Property
    ''' <summary>
    ''' XmlElement on an array, with no XmlArray wrapper, makes each Address a direct child of
    ''' PortAssignments.
    ''' </summary>
    <XmlElement("Address", Namespace:="http://www.vendor.example/XMLSchema")>
    Property Addresses() As tPrivateAddress()
        Set(value As tPrivateAddress())
            p_element_addresses = value
        End Set
        Get
            Return p_element_addresses
        End Get
    End Property
End Class

Public Class tPrivateAddress
    ''' <summary>
    ''' Deserialisation throws if the interface attribute text is not an integer.
    ''' </summary>
    Private p_attribute_interface As Integer
    <XmlAttribute("interface")>
    Property [Interface]() As Integer
        Set(value As Integer)
            p_attribute_interface = value
        End Set
        Get
            Return p_attribute_interface
        End Get
    End Property

    ''' <summary>
    ''' Kept as a string, so the vlanId text is stored exactly as written, with no numeric parsing
    ''' or range check.
    ''' </summary>
    Private p_attribute_vlanId As String
    <XmlAttribute("vlanId")>
    Property VlanId() As String
        Get
            Return p_attribute_vlanId
        End Get
        Set(value As String)
            p_attribute_vlanId = value
        End Set
    End Property

    ''' <summary>
    ''' There is no initializer here, so Ports stays Nothing until it is assigned or deserialised,
    ''' unlike Addresses.
    ''' </summary>
    Private p_element_ports() As tPrivatePort
    <XmlElement("Port", Namespace:="http://www.vendor.example/XMLSchema")>
    Property Ports() As tPrivatePort()
        Get
            Return p_element_ports
        End Get
        Set(value As tPrivatePort())
            p_element_ports = Value
        End Set
    End Property
End Class

Public Class tPrivatePort
    Private p_element_text As String
    ''' <summary>
    ''' XmlText binds the element's character content, so for example a Port element holding the
    ''' text 3 gives Text the value "3".
    ''' </summary>
    <XmlText>
    Property Text() As String
        Get
            Return p_element_text
        End Get
        Set(value As String)
            p_element_text = Value
        End Set
    End Property
End Class
End Namespace
