' Tap-changer node under tPowerSystemResource that holds repeated SubEquipment children, a type
' string and an optional virtual flag. The flag defaults to False with VirtualSpecified cleared,
' and only its setter raises the tracking flag.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tTapChanger
    Inherits tPowerSystemResource
    
    ''' <summary>
    ''' Reuses tSubEquipment, so each child keeps its own phase and virtual tracking, independent of
    ''' this object's.
    ''' </summary>
    Private p_element_subequipment() As tSubEquipment
    
    Private p_attribute_type As String
    
    Private p_attribute_virtual As Boolean
    
    Private p_attribute_virtual_specified As Boolean
    
    Public Sub New()
        MyBase.New
        Me.p_attribute_virtual = false
        Me.p_attribute_virtual_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute("SubEquipment", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SubEquipment() As tSubEquipment()
        Get
            Return Me.p_element_subequipment
        End Get
        Set
            Me.p_element_subequipment = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("type")> _
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set
            Me.p_attribute_type = value
        End Set
    End Property
    
    ''' <summary>
    ''' Assigning False still raises VirtualSpecified, so an explicit False differs from the
    ''' default.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("virtual")> _
    Public Property [Virtual]() As Boolean
        Get
            Return Me.p_attribute_virtual
        End Get
        Set
            Me.p_attribute_virtual = value
            Me.p_attribute_virtual_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property VirtualSpecified() As Boolean
        Get
            Return Me.p_attribute_virtual_specified
        End Get
    End Property
End Class
End Namespace
