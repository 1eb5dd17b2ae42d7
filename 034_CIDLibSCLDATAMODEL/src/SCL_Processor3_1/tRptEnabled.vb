' Holds a max attribute and a repeated ClientLN child list for XML serialization. Max is tracked
' by a value field plus a presence flag that its setter raises.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tRptEnabled
    Inherits tUnNaming

    ''' <summary>
    ''' max defaults to 1 with its flag False, so Max reads 1 when absent; only MaxSpecified shows
    ''' whether the document gave it.
    ''' </summary>
    Private p_attribute_max As UInteger = 1
    Private p_attribute_max_specified As Boolean = False
    Private p_element_clientln() As tClientLN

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

    <XmlElement("ClientLN", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ClientLN As tClientLN()
        Get
            Return p_element_clientln
        End Get
        Set(value As tClientLN())
            p_element_clientln = value
        End Set
    End Property
End Class
End Namespace
