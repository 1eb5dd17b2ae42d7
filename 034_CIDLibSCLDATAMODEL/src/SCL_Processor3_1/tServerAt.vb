' Maps a single apName string attribute, bound to the SCL namespace, for XML serialization; it
' reads Nothing when absent.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServerAt
    Inherits tUnNaming

    Private p_attribute_apName As String

    <XmlAttribute("apName", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ApName As String
        Get
            Return p_attribute_apName
        End Get
        Set(value As String)
            p_attribute_apName = value
        End Set
    End Property
End Class
End Namespace
