' Abstract control type that adds an optional intgPd attribute and one TrgOps child to tControl.
' intgPd defaults to 0 and is left out of the XML until assigned, after which it is always
' written.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public MustInherit Class tControlWithTriggerOpt
        Inherits tControl

        Private p_attribute_intgPd As UInteger = 0

        Private p_attribute_intgPd_specified As Boolean = False

        Private p_element_trgops As tTrgOps

        <XmlAttributeAttribute(AttributeName:="intgPd")> _
        Public Property IntgPd() As UInteger
            Get
                Return p_attribute_intgPd
            End Get
            Set(value As UInteger)
                p_attribute_intgPd = value
                ' On a new object, IntgPd = 0 leaves the stored value unchanged but still raises
                ' the flag and writes intgPd="0".
                p_attribute_intgPd_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property IntgPdSpecified() As Boolean
            Get
                Return p_attribute_intgPd_specified
            End Get
        End Property

        <XmlElementAttribute(ElementName:="TrgOps", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property TrgOps() As tTrgOps
            Get
                Return p_element_trgops
            End Get
            Set(value As tTrgOps)
                p_element_trgops = value
            End Set
        End Property

    End Class
End Namespace
