' Text-valued P entry used inside a physical connection. It inherits tPAddr directly rather than
' tP, so it is not among the types registered on tP, and it adds its own type attribute.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tP_PhysConn
        Inherits tPAddr
        
        <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        Private p_attribute_type As String
        
    End Class
    
    
End Namespace
