' Describes a physical connection by a type attribute and a list of tP_PhysConn entries, each
' written as a repeated P child element.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tPhysConn
        Inherits tUnNaming
        
        <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlElement on an array writes each entry as its own P element with no wrapper element. A
        ''' new object holds Nothing here, so callers must check before indexing, and a Nothing
        ''' array writes no P elements.
        ''' </summary>
        <XmlElementAttribute("P", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property P() As tP_PhysConn()
            Get
                Return Me.p_element_p
            End Get
            Set
                Me.p_element_p = value
            End Set
        End Property
        
        Private p_attribute_type As String
        
        Private p_element_p() As tP_PhysConn
        
    End Class
    
    
End Namespace
