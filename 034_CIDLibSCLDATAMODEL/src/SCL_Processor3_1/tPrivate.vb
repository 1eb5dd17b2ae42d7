' Carries type and source attributes for a private element; both are unqualified and written
' whenever they are not Nothing. Neither has a default value or a presence flag, so an attribute
' that was never set is simply omitted.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tPrivate
        Inherits tAnyContentFromOtherNamespace
        
        <XmlAttributeAttribute("type")>  _
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        <XmlAttributeAttribute("source")>  _
        Public Property Source() As String
            Get
                Return Me.p_attribute_source
            End Get
            Set
                Me.p_attribute_source = value
            End Set
        End Property
        
        Private p_attribute_type As String
        
        Private p_attribute_source As String
        
        Private p_element_content As String
        
    End Class
    
    
End Namespace
