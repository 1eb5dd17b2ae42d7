' P address subtype in the SCL namespace whose schema type name is the same as the class name. Its
' own Type property hides the one inherited from tP.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Class tP_DNSName
        Inherits tP
        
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
