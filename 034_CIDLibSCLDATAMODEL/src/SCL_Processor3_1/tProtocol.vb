' Holds a protocol name as the element's text together with a mustUnderstand flag.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    
    Public Class tProtocol
        
        ''' <summary>
        ''' A Boolean with no Specified flag, so mustUnderstand is always written; on a new object
        ''' it is written as false.
        ''' </summary>
        <XmlAttributeAttribute("mustUnderstand")>  _
        Public Property MustUnderstand() As Boolean
            Get
                Return Me.p_attribute_mustUnderstand
            End Get
            Set
                Me.p_attribute_mustUnderstand = value
            End Set
        End Property
        
        ''' <summary>
        ''' The text is mapped as the XML Schema normalizedString type instead of a plain string.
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
        
        Private p_attribute_mustUnderstand As Boolean
        
        Private p_element_value As String
        
    End Class
    
    
End Namespace
