' Adds a maxAttributes attribute, kept as a string, to the unsigned max inherited from
' tServiceWithMax; it reads Nothing when absent.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServiceWithMaxAndMaxAttributes
    Inherits tServiceWithMax

    Private p_attribute_maxAttributes As String

    <XmlAttribute("maxAttributes")>
    Public Property MaxAttributes As String
        Get
            Return p_attribute_maxAttributes
        End Get
        Set(value As String)
            p_attribute_maxAttributes = value
        End Set
    End Property
End Class
End Namespace
