' Holds the settings of one SCL log control element as XML attributes, which XmlSerializer maps
' through the markers on each property. The string properties have no presence flag, so each one
' is written whenever it is not Nothing. The Boolean and UInt32 properties each pair with a
' read-only XxxSpecified flag, and XmlSerializer checks that flag before writing the attribute.
' For flagged members, each setter stores the value and raises the flag, so the attribute appears
' only after code or the reader has assigned it.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tLogControl
        Inherits tControlWithTriggerOpt
        
        ''' <summary>
        ''' The Namespace argument makes this a namespace-qualified attribute in the SCL namespace.
        ''' logEna, reasonCode and bufTime below are declared without one and map to unqualified
        ''' attributes.
        ''' </summary>
        <XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LdInst() As String
            Get
                Return Me.p_attribute_ldInst
            End Get
            Set
                Me.p_attribute_ldInst = value
            End Set
        End Property
        
        <XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Prefix() As String
            Get
                Return Me.p_attribute_prefix
            End Get
            Set
                Me.p_attribute_prefix = value
            End Set
        End Property
        
        <XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LnClass() As String
            Get
                Return Me.p_attribute_lnClass
            End Get
            Set
                Me.p_attribute_lnClass = value
            End Set
        End Property
        
        <XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LnInst() As String
            Get
                Return Me.p_attribute_lnInst
            End Get
            Set
                Me.p_attribute_lnInst = value
            End Set
        End Property
        
        <XmlAttributeAttribute("logName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LogName() As String
            Get
                Return Me.p_attribute_logName
            End Get
            Set
                Me.p_attribute_logName = value
            End Set
        End Property
        
        <XmlAttributeAttribute("logEna")>  _
        Public Property LogEna() As Boolean
            Get
                Return Me.p_attribute_logEna
            End Get
            Set
                Me.p_attribute_logEna = value
                ' Raising the flag here is the only way LogEnaSpecified becomes True. Assigning
                ' True, the same value as the default, still marks the attribute for output.
                Me.p_attribute_logEna_specified = true
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML, but XmlSerializer still finds it by its
        ''' name to decide whether logEna is written. Example: a new object reports LogEna True and
        ''' LogEnaSpecified False, so no logEna attribute is emitted.
        ''' </summary>
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property LogEnaSpecified() As Boolean
            Get
                Return Me.p_attribute_logEna_specified
            End Get
        End Property
        
        <XmlAttributeAttribute("reasonCode")>  _
        Public Property ReasonCode() As Boolean
            Get
                Return Me.p_attribute_reasonCode
            End Get
            Set
                Me.p_attribute_reasonCode = value
                Me.p_attribute_reasonCode_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property ReasonCodeSpecified() As Boolean
            Get
                Return Me.p_attribute_reasonCode_specified
            End Get
        End Property
        
        ''' <summary>
        ''' Unsigned 32-bit, so a negative value cannot be stored. The setter flags the value as
        ''' present in the same way LogEna does.
        ''' </summary>
        <XmlAttributeAttribute("bufTime")>  _
        Public Property BufTime() As UInt32
            Get
                Return Me.p_attribute_bufTime
            End Get
            Set
                Me.p_attribute_bufTime = value
                Me.p_attribute_bufTime_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property BufTimeSpecified() As Boolean
            Get
                Return Me.p_attribute_bufTime_specified
            End Get
        End Property
        
        Private p_attribute_ldInst As String
        
        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so prefix is written as an empty
        ''' attribute unless it is set to Nothing.
        ''' </summary>
        Private p_attribute_prefix As String = ""
        
        ''' <summary>
        ''' Defaults to LLN0, which is what a caller sees when no lnClass was assigned or read.
        ''' </summary>
        Private p_attribute_lnClass As String = "LLN0"
        
        Private p_attribute_lnInst As String
        
        Private p_attribute_logName As String
        
        ''' <summary>
        ''' These defaults are what the getters return while the matching flag is False, so absent
        ''' logEna, reasonCode and bufTime attributes read back as True, True and 0.
        ''' </summary>
        Private p_attribute_logEna As Boolean = True
        
        Private p_attribute_logEna_specified As Boolean = False
        
        Private p_attribute_reasonCode As Boolean = True
        
        Private p_attribute_reasonCode_specified As Boolean = False
        
        Private p_attribute_bufTime As UInt32 = 0
        
        Private p_attribute_bufTime_specified As Boolean = False
        
    End Class
    
    
End Namespace
