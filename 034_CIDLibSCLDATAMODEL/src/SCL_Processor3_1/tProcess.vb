Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    ''' <summary>
    ''' Process container for equipment, substations, lines and further processes.
    ''' </summary>
    Public Class tProcess
        Inherits tGeneralEquipmentContainer
        
        ''' <summary>
        ''' The serializer writes this as a "type" attribute qualified with the SCL namespace rather
        ''' than as an unqualified attribute, and a Type of Nothing writes no attribute.
        ''' </summary>
        <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        ''' <summary>
        ''' Declaration order fixes the write order: ConductingEquipment, Substation, Line, then
        ''' Process, after the base class elements.
        ''' </summary>
        <XmlElementAttribute("ConductingEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ConductingEquipment() As tConductingEquipment()
            Get
                ' Hands back the stored array itself rather than a copy, so changing its elements
                ' changes this process.
                Return Me.p_element_conductingequipment
            End Get
            Set
                ' Keeps the caller's array reference without checks; Nothing or an empty array
                ' writes no ConductingEquipment elements.
                Me.p_element_conductingequipment = value
            End Set
        End Property
        
        ''' <summary>
        ''' Because the element attribute sits on an array, each Substation appears as a repeated
        ''' sibling element with no wrapper element around the group.
        ''' </summary>
        <XmlElementAttribute("Substation", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Substation() As tSubstation()
            Get
                Return Me.p_element_substation
            End Get
            Set
                Me.p_element_substation = value
            End Set
        End Property
        
        <XmlElementAttribute("Line", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Line() As tLine()
            Get
                Return Me.p_element_line
            End Get
            Set
                ' Stores the reference as given, so a caller who later changes that array also
                ' changes what this process writes.
                Me.p_element_line = value
            End Set
        End Property
        
        ''' <summary>
        ''' Self-referencing, so processes can nest to any depth. Each level keeps its own array.
        ''' </summary>
        <XmlElementAttribute("Process", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Process() As tProcess()
            Get
                Return Me.p_element_process
            End Get
            Set
                Me.p_element_process = value
            End Set
        End Property
        
        ''' <summary>
        ''' Stays Nothing until the Type setter assigns it.
        ''' </summary>
        Private p_attribute_type As String
        
        Private p_element_conductingequipment() As tConductingEquipment
        
        Private p_element_substation() As tSubstation
        
        Private p_element_line() As tLine
        
        ''' <summary>
        ''' Holds only the direct child processes; deeper levels live in each child's own field.
        ''' </summary>
        Private p_element_process() As tProcess
        
    End Class
    
    
End Namespace
