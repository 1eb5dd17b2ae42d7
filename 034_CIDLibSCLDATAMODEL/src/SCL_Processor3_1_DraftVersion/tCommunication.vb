' Maps a communication element as the tUnNaming members plus a list of SubNetwork children, one
' array entry per SubNetwork element in document order, with no wrapper element.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tCommunication
        Inherits tUnNaming

        Private p_element_subnetwork() As tSubNetwork

        <XmlElementAttribute(ElementName:="SubNetwork", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SubNetwork() As tSubNetwork()
            Get
                Return p_element_subnetwork
            End Get
            Set(value() As tSubNetwork)
                p_element_subnetwork = value
            End Set
        End Property

    End Class
End Namespace
