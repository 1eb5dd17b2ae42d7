' Concrete IP address entry that derives from the abstract tP_IPbase and keeps its class name as
' its schema type name. It redeclares Type with separate storage, which hides the tP member.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Class tP_IP
        Inherits tP_IPbase
        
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
