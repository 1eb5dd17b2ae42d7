' Describes sampled-value service capabilities: the max inherited from tServiceWithMax plus a
' delivery mode and a deliveryConf flag, each with its own specified flag. The flags start false
' and only the setters raise them. DeliverySpecified and DeliveryConfSpecified therefore report
' whether a value was assigned or parsed, rather than left at the constructor defaults of
' multicast and False.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSMVsc
    Inherits tServiceWithMax
    
    Private p_attribute_delivery As tSMVDeliveryEnum
    
    Private p_attribute_delivery_specified As Boolean
    
    Private p_attribute_deliveryConf As Boolean
    
    Private p_attribute_deliveryConf_specified As Boolean
    
    Public Sub New()
        MyBase.New
        ' multicast is the starting value, but DeliverySpecified stays false until the setter
        ' runs.
        Me.p_attribute_delivery = tSMVDeliveryEnum.multicast
        Me.p_attribute_delivery_specified = false
        Me.p_attribute_deliveryConf = false
        Me.p_attribute_deliveryConf_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("delivery", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property Delivery() As tSMVDeliveryEnum
        Get
            Return Me.p_attribute_delivery
        End Get
        Set
            Me.p_attribute_delivery = value
            Me.p_attribute_delivery_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property DeliverySpecified() As Boolean
        Get
            Return Me.p_attribute_delivery_specified
        End Get
    End Property
    
    ''' <summary>
    ''' Unqualified attribute, whereas delivery above is bound to the SCL namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("deliveryConf")> _
    Public Property DeliveryConf() As Boolean
        Get
            Return Me.p_attribute_deliveryConf
        End Get
        Set
            Me.p_attribute_deliveryConf = value
            Me.p_attribute_deliveryConf_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property DeliveryConfSpecified() As Boolean
        Get
            Return Me.p_attribute_deliveryConf_specified
        End Get
    End Property
End Class
End Namespace
