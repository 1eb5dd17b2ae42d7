' Makes max optional and stands apart from tServiceWithMax rather than inheriting from it. The
' setter records each assignment, and MaxSpecified reports whether max was given.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tServiceWithOptionalMax
    
    Private p_attribute_max As UInteger
    
    Private p_attribute_max_specified As Boolean
    
    Public Sub New()
        MyBase.New
        ' max stays at 0 but is marked unspecified, so the default 0 can be told apart from an
        ' explicitly assigned 0.
        Me.p_attribute_max_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("max")> _
    Public Property Max() As UInteger
        Get
            Return Me.p_attribute_max
        End Get
        Set
            Me.p_attribute_max = value
            Me.p_attribute_max_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property MaxSpecified() As Boolean
        Get
            Return Me.p_attribute_max_specified
        End Get
    End Property
End Class
End Namespace
