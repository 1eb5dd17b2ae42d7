' Holds the P child elements of an address as an array, one entry per P element in document order,
' with no wrapper element around them.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tAddress

        Private p_element_p() As tP

        <XmlElementAttribute(ElementName:="P", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property P() As tP()
            Get
                Return p_element_p
            End Get
            Set(value() As tP)
                p_element_p = value
            End Set
        End Property

    End Class
End Namespace
