' Records how the log service handles three settings, logEna, trgOps and intgPd, each stored as a
' tServiceSettingsEnum attribute with its own presence flag. A setter stores the value and marks
' it specified. XmlSerializer reads the matching read-only XxxSpecified property to decide whether
' to write the attribute, so settings that were never assigned are left out of the output.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tLogSettings
        Inherits tServiceSettings
        
        <XmlAttributeAttribute("logEna", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LogEna() As tServiceSettingsEnum
            Get
                Return Me.p_attribute_logEna
            End Get
            Set
                Me.p_attribute_logEna = value
                Me.p_attribute_logEna_specified = true
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore hides this flag from the XML. It becomes True only through the LogEna setter
        ''' and cannot be cleared afterwards.
        ''' </summary>
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property LogEnaSpecified() As Boolean
            Get
                Return Me.p_attribute_logEna_specified
            End Get
        End Property
        
        <XmlAttributeAttribute("trgOps", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property TrgOps() As tServiceSettingsEnum
            Get
                Return Me.p_attribute_trgOps
            End Get
            Set
                Me.p_attribute_trgOps = value
                Me.p_attribute_trgOps_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property TrgOpsSpecified() As Boolean
            Get
                Return Me.p_attribute_trgOps_specified
            End Get
        End Property
        
        <XmlAttributeAttribute("intgPd", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property IntgPd() As tServiceSettingsEnum
            Get
                Return Me.p_attribute_intgPd
            End Get
            Set
                Me.p_attribute_intgPd = value
                Me.p_attribute_intgPd_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property IntgPdSpecified() As Boolean
            Get
                Return Me.p_attribute_intgPd_specified
            End Get
        End Property
        
        ''' <summary>
        ''' All three settings start at tServiceSettingsEnum.Fix, which is the value the getters
        ''' return while the attribute is unspecified.
        ''' </summary>
        Private p_attribute_logEna As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        
        Private p_attribute_logEna_specified As Boolean = False
        
        Private p_attribute_trgOps As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        
        Private p_attribute_trgOps_specified As Boolean = False
        
        Private p_attribute_intgPd As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        
        Private p_attribute_intgPd_specified As Boolean = False
        
    End Class
    
    
End Namespace
