' Sub-function node under tPowerSystemResource that holds repeated GeneralEquipment and
' ConductingEquipment children and a type attribute, with no constructor logic or specified flags.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSubFunction
    Inherits tPowerSystemResource
    
    ''' <summary>
    ''' Both arrays start as Nothing, which writes no child elements. Each entry maps to one
    ''' unwrapped element, and on reading the serializer fills the array with every matching child.
    ''' </summary>
    Private p_element_generalequipment() As tGeneralEquipment
    
    Private p_element_conductingequipment() As tConductingEquipment
    
    Private p_attribute_type As String
    
    <System.Xml.Serialization.XmlElementAttribute("GeneralEquipment", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property GeneralEquipment() As tGeneralEquipment()
        Get
            Return Me.p_element_generalequipment
        End Get
        Set
            Me.p_element_generalequipment = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConductingEquipment", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConductingEquipment() As tConductingEquipment()
        Get
            Return Me.p_element_conductingequipment
        End Get
        Set
            Me.p_element_conductingequipment = value
        End Set
    End Property
    
    ''' <summary>
    ''' Free-form string with no default; Nothing omits the attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("type")> _
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set
            Me.p_attribute_type = value
        End Set
    End Property
End Class
End Namespace
