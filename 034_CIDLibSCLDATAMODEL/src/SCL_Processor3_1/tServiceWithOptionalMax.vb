' Holds an optional max attribute; unlike tServiceWithMax, it pairs the value with a flag that the
' setter raises.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServiceWithOptionalMax

    ''' <summary>
    ''' max reads 0 until set, so MaxSpecified is the only way to tell an absent max from an
    ''' explicit 0.
    ''' </summary>
    Private p_attribute_max As UInteger
    Private p_attribute_max_specified As Boolean = False

    <XmlAttribute("max")>
    Public Property Max As UInteger
        Get
            Return p_attribute_max
        End Get
        Set(value As UInteger)
            p_attribute_max = value
            p_attribute_max_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property MaxSpecified As Boolean
        Get
            Return (p_attribute_max_specified)
        End Get
    End Property
End Class
End Namespace
