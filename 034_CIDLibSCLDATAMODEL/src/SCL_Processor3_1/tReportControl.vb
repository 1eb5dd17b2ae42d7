' Describes an SCL report control block as attributes plus two optional child elements. rptID and
' confRev have no presence flag and are written whenever they hold a value. buffered, bufTime and
' indexed each pair with a read-only XxxSpecified flag that the setter raises and XmlSerializer
' checks before writing. OptFields and RptEnabled are single child elements that are left out
' while they are Nothing.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    Public Class tReportControl
        Inherits tControlWithTriggerOpt
        
        ''' <summary>
        ''' Namespace-qualified in the SCL namespace, unlike confRev and the other attributes below,
        ''' which are unqualified.
        ''' </summary>
        <XmlAttributeAttribute("rptID", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property RptID() As String
            Get
                Return Me.p_attribute_rptID
            End Get
            Set
                Me.p_attribute_rptID = value
            End Set
        End Property
        
        ''' <summary>
        ''' A UInt32 with no Specified flag, so confRev is always written, as 0 if it was never
        ''' assigned.
        ''' </summary>
        <XmlAttributeAttribute("confRev")>  _
        Public Property ConfRev() As UInt32
            Get
                Return Me.p_attribute_confRev
            End Get
            Set
                Me.p_attribute_confRev = value
            End Set
        End Property
        
        <XmlAttributeAttribute("buffered")>  _
        Public Property Buffered() As Boolean
            Get
                Return Me.p_attribute_buffered
            End Get
            Set
                Me.p_attribute_buffered = value
                ' Assigning Buffered, even to False, flags the attribute for output, and the flag
                ' cannot be cleared again.
                Me.p_attribute_buffered_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property BufferedSpecified() As Boolean
            Get
                Return Me.p_attribute_buffered_specified
            End Get
        End Property
        
        <XmlAttributeAttribute("bufTime")>  _
        Public Property BufTime() As UInt32
            Get
                Return Me.p_attribute_bufTime
            End Get
            Set
                Me.p_attribute_bufTime = value
                ' The flag rises on any assignment, so bufTime="0" is written once it is set to 0
                ' explicitly, but not when it is left at its default.
                Me.p_attribute_bufTime_specified = true
            End Set
        End Property
        
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property BufTimeSpecified() As Boolean
            Get
                Return Me.p_attribute_bufTime_specified
            End Get
        End Property
        
        <XmlAttributeAttribute("indexed")>  _
        Public Property Indexed() As Boolean
            Get
                Return Me.p_attribute_indexed
            End Get
            Set
                Me.p_attribute_indexed = value
                Me.p_attribute_indexed_specified = true
            End Set
        End Property
        
        ''' <summary>
        ''' Example: a new report control reads Indexed as True with IndexedSpecified False, so no
        ''' indexed attribute is written. Setting Indexed = True afterwards writes indexed="true".
        ''' </summary>
        <XmlIgnoreAttribute()>  _
        Public ReadOnly Property IndexedSpecified() As Boolean
            Get
                Return Me.p_attribute_indexed_specified
            End Get
        End Property
        
        ''' <summary>
        ''' A single object rather than an array, so at most one OptFields element is written. It
        ''' stays Nothing until it is assigned or read.
        ''' </summary>
        <XmlElementAttribute("OptFields", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property OptFields() As OptFields 
            Get
                Return Me.p_element_optfields
            End Get
            Set
                Me.p_element_optfields = value
            End Set
        End Property
        
        <XmlElementAttribute("RptEnabled", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property RptEnabled() As tRptEnabled 
            Get
                Return Me.p_element_rptenabled
            End Get
            Set
                Me.p_element_rptenabled = value
            End Set
        End Property
        
        Private p_attribute_rptID As String
        
        Private p_attribute_confRev As UInt32
        
        Private p_attribute_buffered As Boolean = False
        
        Private p_attribute_buffered_specified As Boolean = False
        
        Private p_attribute_bufTime As UInt32 = 0
        
        Private p_attribute_bufTime_specified As Boolean = False
        
        ''' <summary>
        ''' indexed defaults to True, while buffered and bufTime default to False and 0. These are
        ''' the values the getters return for an absent attribute.
        ''' </summary>
        Private p_attribute_indexed As Boolean = True
        
        Private p_attribute_indexed_specified As Boolean = False
        
        Private p_element_optfields As OptFields
        
        Private p_element_rptenabled As tRptEnabled
        
    End Class
    
    
End Namespace
