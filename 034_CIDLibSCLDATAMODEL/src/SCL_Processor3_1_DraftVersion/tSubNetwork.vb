' Sub-network description deriving from tNaming, with a single BitRate child, repeated ConnectedAP
' children and a type string.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSubNetwork
    Inherits tNaming
    
    ''' <summary>
    ''' A single object rather than an array, so at most one BitRate element is written, and Nothing
    ''' omits it.
    ''' </summary>
    Private p_element_bitrate As tBitRateInMbPerSec
    
    ''' <summary>
    ''' Each connected access point becomes a separate ConnectedAP element directly under the
    ''' sub-network.
    ''' </summary>
    Private p_element_connectedap() As tConnectedAP
    
    Private p_attribute_type As String
    
    <System.Xml.Serialization.XmlElementAttribute("BitRate", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property BitRate() As tBitRateInMbPerSec
        Get
            Return Me.p_element_bitrate
        End Get
        Set
            Me.p_element_bitrate = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConnectedAP", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConnectedAP() As tConnectedAP()
        Get
            Return Me.p_element_connectedap
        End Get
        Set
            Me.p_element_connectedap = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("type")> _
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set
            Me.p_attribute_type = value
        End Set
    End Property
End Class
End Namespace
