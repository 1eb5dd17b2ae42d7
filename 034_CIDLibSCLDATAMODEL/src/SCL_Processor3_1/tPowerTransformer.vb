' Models a power transformer element as an enumerated type attribute plus three repeated child
' element lists. The lists hold windings, sub-equipment and equipment functions. Each array maps
' to repeated elements with no wrapper, and a Nothing array writes none of them.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tPowerTransformer
        Inherits tEquipment
        
        ''' <summary>
        ''' No Specified flag backs this enum, so XmlSerializer always writes the type attribute. On
        ''' a new object it holds the enum's default value.
        ''' </summary>
        <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Type() As tPowerTransformerEnum
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each tTransformerWinding becomes one TransformerWinding element in the SCL namespace,
        ''' placed directly under the transformer with no wrapping list element.
        ''' </summary>
        <XmlElementAttribute("TransformerWinding", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property TransformerWinding() As tTransformerWinding()
            Get
                Return Me.p_element_transformerwinding
            End Get
            Set
                Me.p_element_transformerwinding = value
            End Set
        End Property
        
        <XmlElementAttribute("SubEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SubEquipment() As tSubEquipment()
            Get
                Return Me.p_element_subequipment
            End Get
            Set
                Me.p_element_subequipment = value
            End Set
        End Property
        
        <XmlElementAttribute("EqFunction", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property EqFunction() As tEqFunction()
            Get
                Return Me.p_element_eqfunction
            End Get
            Set
                Me.p_element_eqfunction = value
            End Set
        End Property
        
        ''' <summary>
        ''' The three arrays start as Nothing, so code that iterates over them must handle that case
        ''' first.
        ''' </summary>
        Private p_attribute_type As tPowerTransformerEnum
        
        Private p_element_transformerwinding() As tTransformerWinding
        
        Private p_element_subequipment() As tSubEquipment
        
        Private p_element_eqfunction() As tEqFunction
        
    End Class
    
    
End Namespace
