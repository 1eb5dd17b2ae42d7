' Substation node extending tEquipmentContainer with repeated VoltageLevel and Function children.
' Each array element maps to one unwrapped XML element, and Nothing produces none.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSubstation
    Inherits tEquipmentContainer
    
    Private p_element_voltagelevel() As tVoltageLevel
    
    Private p_element_function() As tFunction
    
    <System.Xml.Serialization.XmlElementAttribute("VoltageLevel", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property VoltageLevel() As tVoltageLevel()
        Get
            Return Me.p_element_voltagelevel
        End Get
        Set
            Me.p_element_voltagelevel = value
        End Set
    End Property
    
    ''' <summary>
    ''' Bracketed because Function is a VB keyword; the element name in the XML stays Function.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Function", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property [Function]() As tFunction()
        Get
            Return Me.p_element_function
        End Get
        Set
            Me.p_element_function = value
        End Set
    End Property
End Class
End Namespace
