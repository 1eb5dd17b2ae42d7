' Holds a single max attribute as a string, unlike the unsigned max of tServiceWithMax; it reads
' Nothing when absent.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServiceWithMaxNonZero

    Private p_attribute_max As String

    <XmlAttribute("max")>
    Public Property Max As String
        Get
            Return p_attribute_max
        End Get
        Set(value As String)
            p_attribute_max = value
        End Set
    End Property
End Class
End Namespace
