' Records which redundancy protocols are flagged, hsr, prp and rstp, each as an optional Boolean
' attribute. Each property pairs with a read-only XxxSpecified flag that its setter raises.
' XmlSerializer writes an attribute only when that flag is True.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tRedProt
        
        <XmlAttributeAttribute("hsr")>  _
        Public Property Hsr() As Boolean
            Get
                Return Me.p_attribute_hsr
            End Get
            Set
                Me.p_attribute_hsr = value
                ' Setting Hsr, even to False, marks it as specified. An explicitly false hsr is
                ' therefore written, while one that was never assigned is omitted.
                Me.p_attribute_hsr_specified = true
            End Set
        End Property
        
        ''' <summary>
        ''' This flag is the only way to tell an absent attribute from an explicit false, because
        ''' both read back as False from Hsr. It cannot be cleared once raised.
        ''' </summary>
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property HsrSpecified() As Boolean
            Get
                Return Me.p_attribute_hsr_specified
            End Get
        End Property
        
        <XmlAttributeAttribute("prp")>  _
        Public Property Prp() As Boolean
            Get
                Return Me.p_attribute_prp
            End Get
            Set
                Me.p_attribute_prp = value
                Me.p_attribute_prp_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property PrpSpecified() As Boolean
            Get
                Return Me.p_attribute_prp_specified
            End Get
        End Property
        
        <XmlAttributeAttribute("rstp")>  _
        Public Property Rstp() As Boolean
            Get
                Return Me.p_attribute_rstp
            End Get
            Set
                Me.p_attribute_rstp = value
                Me.p_attribute_rstp_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property RstpSpecified() As Boolean
            Get
                Return Me.p_attribute_rstp_specified
            End Get
        End Property
        
        ''' <summary>
        ''' All three values and their flags start False. Example: after only Prp = True is
        ''' assigned, Prp and PrpSpecified are True, while Hsr and Rstp read False with their flags
        ''' False. Only prp then appears in the output.
        ''' </summary>
        Private p_attribute_hsr As Boolean = False
        
        Private p_attribute_hsr_specified As Boolean = False
        
        Private p_attribute_prp As Boolean = False
        
        Private p_attribute_prp_specified As Boolean = False
        
        Private p_attribute_rstp As Boolean = False
        
        Private p_attribute_rstp_specified As Boolean = False
        
    End Class
    
    
End Namespace
