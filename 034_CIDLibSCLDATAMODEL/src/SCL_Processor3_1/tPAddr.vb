' Base that holds a P address as the element's text content. XmlText maps Value to the characters
' between the tags rather than to an attribute or a child element.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tPAddr
        
        <XmlTextAttribute()> _
        Public Property Value() As String
            Get
                Return Me.p_value
            End Get
            Set
                Me.p_value = value
            End Set
        End Property
        
        Private p_value As String
        
    End Class
    
    
End Namespace
