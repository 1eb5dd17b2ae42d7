' Maps a server element for XML serialization. It has a timeout attribute with a presence flag, an
' optional Authentication child, and repeated LDevice and Association children held as arrays.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServer
    Inherits tUnNaming

    ''' <summary>
    ''' timeout defaults to 30 with its flag False, so Timeout reads 30 when absent;
    ''' TimeoutSpecified shows whether 30 came from the document or from the default.
    ''' </summary>
    Private p_attribute_timeout As UInteger = 30
    Private p_attribute_timeout_specified As Boolean = False
    Private p_element_authentication As Authentication
    ''' <summary>
    ''' The LDevice and Association arrays start as Nothing, and their setters replace the whole
    ''' array rather than appending to it.
    ''' </summary>
    Private p_element_ldevice() As tLDevice
    Private p_element_association() As tAssociation

    <XmlAttribute("timeout")>
    Public Property Timeout As UInteger
        Get
            Return p_attribute_timeout
        End Get
        Set(value As UInteger)
            p_attribute_timeout = value
            p_attribute_timeout_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property TimeoutSpecified As Boolean
        Get
            Return (p_attribute_timeout_specified)
        End Get
    End Property

    <XmlElement("Authentication", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Authentication As Authentication
        Get
            Return p_element_authentication
        End Get
        Set(value As Authentication)
            p_element_authentication = value
        End Set
    End Property

    <XmlElement("LDevice", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property LDevice As tLDevice()
        Get
            Return p_element_ldevice
        End Get
        Set(value As tLDevice())
            p_element_ldevice = value
        End Set
    End Property

    <XmlElement("Association", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Association As tAssociation()
        Get
            Return p_element_association
        End Get
        Set(value As tAssociation())
            p_element_association = value
        End Set
    End Property
End Class
End Namespace
