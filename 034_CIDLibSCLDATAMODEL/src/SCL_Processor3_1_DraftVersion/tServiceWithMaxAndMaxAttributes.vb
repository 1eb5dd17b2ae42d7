' Extends tServiceWithMax with maxAttributes held as a string, so no numeric range is checked
' here, and a value of Nothing leaves the attribute out of the XML.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tServiceWithMaxAndMaxAttributes
    Inherits tServiceWithMax
    
    Private p_attribute_maxAttributes As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("maxAttributes")> _
    Public Property MaxAttributes() As String
        Get
            Return Me.p_attribute_maxAttributes
        End Get
        Set
            Me.p_attribute_maxAttributes = value
        End Set
    End Property
End Class
End Namespace
