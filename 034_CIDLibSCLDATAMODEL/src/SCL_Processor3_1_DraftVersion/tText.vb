' Text node that inherits its content handling from tAnyContentFromOtherNamespace and adds only an
' optional, unqualified source attribute, which is omitted while Nothing.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tText
    Inherits tAnyContentFromOtherNamespace
    
    Private p_attribute_source As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("source")> _
    Public Property Source() As String
        Get
            Return Me.p_attribute_source
        End Get
        Set
            Me.p_attribute_source = value
        End Set
    End Property
End Class
End Namespace
