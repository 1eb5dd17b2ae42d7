' Maps an access point element of an SCL document to and from XML through
' System.Xml.Serialization. It covers the name, router, clock and kdc attributes, single Server,
' ServerAt and Services children, and repeated LN, GOOSESecurity and SMVSecurity children. Each
' Boolean attribute pairs a backing value with a flag that its setter raises. A read-only
' Specified property exposes that flag, so the serializer writes the attribute only after
' something has assigned it. Members shared with other elements come from tUnNaming.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tAccessPoint
        Inherits tUnNaming

        Private p_attribute_name As String

        ''' <summary>
        ''' Starts False, but this value alone does not cause router to be written; the paired flag
        ''' decides that.
        ''' </summary>
        Private p_attribute_router As Boolean = False

        ''' <summary>
        ''' Raised by any assignment to Router, including False, and never lowered again by this
        ''' class. Deserializing a router attribute goes through the setter, so that raises it too.
        ''' </summary>
        Private p_attribute_router_specified As Boolean = False

        Private p_attribute_clock As Boolean = False

        Private p_attribute_clock_specified As Boolean = False

        Private p_attribute_kdc As Boolean = False

        Private p_attribute_kdc_specified As Boolean = False


        Private p_element_server As tServer

        Private p_element_ln() As tLN

        Private p_element_serverat As tServerAt

        Private p_element_services As tServices

        Private p_element_goosesecurity() As tCertificate

        Private p_element_smvsecurity() As tCertificate


        ''' <summary>
        ''' Name is declared with the SCL namespace URI, whereas router, clock and kdc declare none;
        ''' keep that difference in mind when attributes are matched by namespace.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="name", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Name() As String
            Get
                Return p_attribute_name
            End Get
            Set(value As String)
                p_attribute_name = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="router")> _
        Public Property Router() As Boolean
            Get
                Return p_attribute_router
            End Get
            Set(value As Boolean)
                p_attribute_router = value
                ' Example: a new object has Router False and RouterSpecified False, so no router
                ' attribute is written. After Router = False the value is unchanged, but
                ' RouterSpecified is True, so router="false" appears in the output.
                p_attribute_router_specified = True
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML itself. The serializer still reads a property
        ''' named RouterSpecified to decide whether to emit Router, by the library's Specified
        ''' naming convention.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public ReadOnly Property RouterSpecified() As Boolean
            Get
                Return p_attribute_router_specified
            End Get

        End Property


        <XmlAttributeAttribute(AttributeName:="clock")> _
        Public Property Clock() As Boolean
            Get
                Return p_attribute_clock
            End Get
            Set(value As Boolean)
                p_attribute_clock = value
                p_attribute_clock_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property ClockSpecified() As Boolean
            Get
                Return p_attribute_clock_specified
            End Get

        End Property

        <XmlAttributeAttribute(AttributeName:="kdc")> _
        Public Property Kdc() As Boolean
            Get
                Return p_attribute_kdc
            End Get
            Set(value As Boolean)
                p_attribute_kdc = value
                p_attribute_kdc_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property KdcSpecified() As Boolean
            Get
                Return p_attribute_kdc_specified
            End Get

        End Property

        <XmlElementAttribute(ElementName:="Server", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Server() As tServer
            Get
                Return p_element_server
            End Get
            Set(value As tServer)
                p_element_server = value
            End Set
        End Property

        ''' <summary>
        ''' Each LN child element becomes one array entry, with no wrapper element; Nothing means no
        ''' LN element is written.
        ''' </summary>
        <XmlElementAttribute(ElementName:="LN", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LN() As tLN()
            Get
                Return p_element_ln
            End Get
            Set(value() As tLN)
                p_element_ln = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="ServerAt", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ServerAt() As tServerAt
            Get
                Return p_element_serverat
            End Get
            Set(value As tServerAt)
                p_element_serverat = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="Services", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Services() As tServices
            Get
                Return p_element_services
            End Get
            Set(value As tServices)
                p_element_services = value
            End Set
        End Property

        ''' <summary>
        ''' GOOSESecurity and SMVSecurity share the tCertificate type and are told apart only by
        ''' element name, so changing either ElementName changes which list a certificate lands in.
        ''' </summary>
        <XmlElementAttribute(ElementName:="GOOSESecurity", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property GOOSESecurity() As tCertificate()
            Get
                Return p_element_goosesecurity
            End Get
            Set(value() As tCertificate)
                p_element_goosesecurity = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="SMVSecurity", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SMVSecurity() As tCertificate()
            Get
                Return p_element_smvsecurity
            End Get
            Set(value() As tCertificate)
                p_element_smvsecurity = value
            End Set
        End Property

    End Class
End Namespace
