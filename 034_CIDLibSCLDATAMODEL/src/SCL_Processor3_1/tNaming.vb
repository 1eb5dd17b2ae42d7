' Abstract base that gives derived SCL elements a name attribute and an optional desc attribute.
' Name is written whenever it is not Nothing, while Desc is written only after it has been
' assigned, as DescSpecified records.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    
    Public MustInherit Class tNaming
        Inherits tBaseElement
        
        <XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Name() As String
            Get
                Return Me.p_attribute_name
            End Get
            Set
                Me.p_attribute_name = value
            End Set
        End Property
        
        <XmlAttributeAttribute("desc")>  _
        Public Property Desc() As String
            Get
                Return Me.p_attribute_desc
            End Get
            Set
                Me.p_attribute_desc = value
                Me.p_attribute_desc_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return Me.p_attribute_desc_specified
            End Get
        End Property
        
        Private p_attribute_name As String
        
        ''' <summary>
        ''' Desc reads as an empty string, not Nothing, until something assigns it.
        ''' </summary>
        Private p_attribute_desc As String = ""
        
        Private p_attribute_desc_specified As Boolean = False
        
    End Class
    
    
End Namespace
