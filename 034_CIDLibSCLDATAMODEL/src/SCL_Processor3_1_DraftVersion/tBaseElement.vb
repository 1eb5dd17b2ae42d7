' Abstract base that gives derived elements a Text child, any number of Private children, and
' catch-all arrays. Those arrays hold attributes and child elements that no member of the concrete
' type maps. With them the serializer can carry extension content through a read and a write
' without a dedicated class for it.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public MustInherit Class tBaseElement

        Private p_attribute_attributes() As XmlAttribute

        Private p_element_elements() As Object

        Private p_element_text As tText

        Private p_element_private() As tPrivate

        <XmlAnyAttributeAttribute()> _
        Public Property Attributes() As XmlAttribute()
            Get
                Return p_attribute_attributes
            End Get
            Set(value() As XmlAttribute)
                p_attribute_attributes = value
            End Set
        End Property

        ''' <summary>
        ''' Receives child elements that match no mapped member of the concrete class, in place of
        ''' dropping them.
        ''' </summary>
        <XmlAnyElementAttribute()> _
        Public Property Elements() As Object()
            Get
                Return p_element_elements
            End Get
            Set(value() As Object)
                p_element_elements = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="Text", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Text() As tText
            Get
                Return p_element_text
            End Get
            Set(value As tText)
                p_element_text = value
            End Set
        End Property

        ''' <summary>
        ''' The brackets are needed because Private is a VB keyword; the XML element name is still
        ''' Private.
        ''' </summary>
        <XmlElementAttribute(ElementName:="Private", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property [Private]() As tPrivate()
            Get
                Return p_element_private
            End Get
            Set(value() As tPrivate)
                p_element_private = value
            End Set
        End Property

    End Class
End Namespace
