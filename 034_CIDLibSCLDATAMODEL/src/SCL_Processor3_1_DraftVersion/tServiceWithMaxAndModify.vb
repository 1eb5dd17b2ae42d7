' Adds a modify flag to the max inherited from tServiceWithMax, using the same pattern in which
' the setter raises a tracking flag that ModifySpecified exposes.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tServiceWithMaxAndModify
    Inherits tServiceWithMax
    
    Private p_attribute_modify As Boolean
    
    Private p_attribute_modify_specified As Boolean
    
    Public Sub New()
        MyBase.New
        ' Defaults to True; ModifySpecified stays false until a value is assigned or read from
        ' XML.
        Me.p_attribute_modify = true
        Me.p_attribute_modify_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("modify")> _
    Public Property Modify() As Boolean
        Get
            Return Me.p_attribute_modify
        End Get
        Set
            Me.p_attribute_modify = value
            Me.p_attribute_modify_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property ModifySpecified() As Boolean
        Get
            Return Me.p_attribute_modify_specified
        End Get
    End Property
End Class
End Namespace
