' P address subtype mapped by TypeName to the hyphenated schema name that appears in xsi:type. Its
' redeclared Type hides the tP member.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    <System.Xml.Serialization.XmlTypeAttribute(TypeName:="tP_OSI-PSEL",  _
        Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Class tP_OSI_PSEL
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
