' Sub-equipment entry derived from tPowerSystemResource that adds a phase and a virtual flag. Both
' start at defaults, phase none and virtual False, with their specified flags cleared. Each setter
' raises its flag, so PhaseSpecified and VirtualSpecified show whether the value was assigned or
' came from the XML.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSubEquipment
    Inherits tPowerSystemResource
    
    Private p_attribute_phase As tPhaseEnum
    
    Private p_attribute_phase_specified As Boolean
    
    Private p_attribute_virtual As Boolean
    
    Private p_attribute_virtual_specified As Boolean
    
    Public Sub New()
        MyBase.New
        ' none is only the starting value; PhaseSpecified stays false until something assigns
        ' Phase.
        Me.p_attribute_phase = tPhaseEnum.none
        Me.p_attribute_phase_specified = false
        Me.p_attribute_virtual = false
        Me.p_attribute_virtual_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("phase", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property Phase() As tPhaseEnum
        Get
            Return Me.p_attribute_phase
        End Get
        Set
            Me.p_attribute_phase = value
            Me.p_attribute_phase_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property PhaseSpecified() As Boolean
        Get
            Return Me.p_attribute_phase_specified
        End Get
    End Property
    
    ''' <summary>
    ''' Unqualified attribute, while phase above is bound to the SCL namespace.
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
