' Base for service elements with a max attribute. max has no flag, so an unset value reads 0 and
' is still written.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServiceWithMax

    Private p_attribute_max As UInteger

    <XmlAttribute("max")>
    Public Property Max As UInteger
        Get
            Return p_attribute_max
        End Get
        Set(value As UInteger)
            p_attribute_max = value
        End Set
    End Property
End Class
End Namespace
