' Maps an element whose text content is a decimal number, with optional unit and multiplier
' attributes. The number is parsed from, and written as, the element's text. The multiplier is
' written only once it has been assigned.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tBitRateInMbPerSec

        Private p_attribute_unit As String

        Private p_attribute_multiplier As tUnitMultiplierEnum

        Private p_attribute_multiplier_specified As Boolean = False

        ''' <summary>
        ''' Parsed from the element text as a Decimal; text that is not a valid number makes
        ''' deserialization fail.
        ''' </summary>
        Private p_element_value As Decimal

        <XmlAttributeAttribute(AttributeName:="unit")> _
        Public Property Unit() As String
            Get
                Return p_attribute_unit
            End Get
            Set(value As String)
                p_attribute_unit = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="multiplier", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Multiplier() As tUnitMultiplierEnum
            Get
                Return p_attribute_multiplier
            End Get
            Set(value As tUnitMultiplierEnum)
                p_attribute_multiplier = value
                ' Setting any multiplier, including the enum's zero value, marks it as given, so
                ' it is written from then on.
                p_attribute_multiplier_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property MultiplierSpecified() As Boolean
            Get
                Return p_attribute_multiplier_specified
            End Get

        End Property

        <XmlTextAttribute()> _
        Public Property Value() As Decimal
            Get
                Return p_element_value
            End Get
            Set(value As Decimal)
                p_element_value = value
            End Set
        End Property

    End Class
End Namespace
