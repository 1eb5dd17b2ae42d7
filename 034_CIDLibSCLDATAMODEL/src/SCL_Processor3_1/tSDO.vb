' Maps the name, type and count string attributes of an element for XML serialization, each a
' plain get/set over a field with no presence flag.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tSDO
    Inherits tUnNaming

    Private p_attribute_name As String
    Private p_attribute_type As String
    ''' <summary>
    ''' count is kept as text and starts as "0", so an absent count reads "0"; a caller needing a
    ''' number must parse it.
    ''' </summary>
    Private p_attribute_count As String = "0"

    <XmlAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Name As String
        Get
            Return p_attribute_name
        End Get
        Set(value As String)
            p_attribute_name = value
        End Set
    End Property

    <XmlAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type As String
        Get
            Return p_attribute_type
        End Get
        Set(value As String)
            p_attribute_type = value
        End Set
    End Property

    <XmlAttribute("count", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Count As String
        Get
            Return p_attribute_count
        End Get
        Set(value As String)
            p_attribute_count = value
        End Set
    End Property

End Class
End Namespace
