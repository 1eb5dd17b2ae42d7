Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    ''' <summary>
    ''' Adds equipment, connectivity node and function lists to the container members it inherits.
    ''' The inherited members are written first.
    ''' </summary>
    Public Class tBay
        Inherits tEquipmentContainer

        ''' <summary>
        ''' Starts as Nothing, so no ConductingEquipment element is written until an array is
        ''' assigned. An empty array also writes no element.
        ''' </summary>
        Private p_element_conductingequipment() As tConductingEquipment

        Private p_element_connectivitynode() As tConnectivityNode

        Private p_element_function() As tFunction

        ''' <summary>
        ''' There is no wrapper element: each array item is written as its own ConductingEquipment
        ''' sibling in the SCL namespace. The three lists come out in declaration order: equipment,
        ''' then nodes, then functions. The array reference is stored and returned as given, so
        ''' items changed through it show up on the next write.
        ''' </summary>
        <XmlElementAttribute(ElementName:="ConductingEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ConductingEquipment() As tConductingEquipment()
            Get
                Return p_element_conductingequipment
            End Get
            Set(value() As tConductingEquipment)
                p_element_conductingequipment = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="ConnectivityNode", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ConnectivityNode() As tConnectivityNode()
            Get
                Return p_element_connectivitynode
            End Get
            Set(value() As tConnectivityNode)
                p_element_connectivitynode = value
            End Set
        End Property

        ''' <summary>
        ''' Function is bracketed because it is a Visual Basic keyword. The written element name
        ''' comes from the attribute, not from the property name.
        ''' </summary>
        <XmlElementAttribute(ElementName:="Function", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property [Function]() As tFunction()
            Get
                Return p_element_function
            End Get
            Set(value() As tFunction)
                p_element_function = value
            End Set
        End Property

    End Class
End Namespace
