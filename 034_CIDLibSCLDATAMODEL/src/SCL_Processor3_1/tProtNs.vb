' Pairs a protocol namespace string, held as the element's text, with a type attribute that
' defaults to 8-MMS.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tProtNs
        
        <XmlAttributeAttribute("type")>  _
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataType normalizedString tells XmlSerializer to treat the text as the XML Schema
        ''' normalizedString type rather than as a plain string.
        ''' </summary>
        <XmlTextAttribute(DataType:="normalizedString")>  _
        Public Property Value() As String
            Get
                Return Me.p_element_value
            End Get
            Set
                Me.p_element_value = value
            End Set
        End Property
        
        ''' <summary>
        ''' Because the default is not empty, a new object writes type="8-MMS" unless the caller
        ''' sets Type to Nothing.
        ''' </summary>
        Private p_attribute_type As String = "8-MMS"
        
        Private p_element_value As String
        
    End Class
    
    
End Namespace
