' Base capability type with one max attribute; since it has no specified flag, the UInteger is
' always serialized, as 0 when never assigned.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tServiceWithMax
    
    Private p_attribute_max As UInteger
    
    <System.Xml.Serialization.XmlAttributeAttribute("max")> _
    Public Property Max() As UInteger
        Get
            Return Me.p_attribute_max
        End Get
        Set
            Me.p_attribute_max = value
        End Set
    End Property
End Class
End Namespace
