' Abstract base that keeps content the serializer cannot map anywhere else: unknown attributes,
' character text and unknown child elements, so a read-then-write round trip can carry them along.
' Subclasses add their own mapped members, and the catch-alls receive only what those members do
' not claim.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public MustInherit Class tAnyContentFromOtherNamespace


        Private p_attribute_attributes() As XmlAttribute

        Private p_element_text As String

        Private p_element_elements() As Object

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
        ''' XmlText collects the element's character content into one string, alongside the unmapped
        ''' child elements.
        ''' </summary>
        <XmlTextAttribute()> _
        Public Property Text() As String
            Get
                Return p_element_text
            End Get
            Set(value As String)
                p_element_text = value
            End Set
        End Property

        <XmlAnyElementAttribute()> _
        Public Property Elements() As Object()
            Get
                Return p_element_elements
            End Get
            Set(value() As Object)
                p_element_elements = value
            End Set
        End Property

    End Class
End Namespace
