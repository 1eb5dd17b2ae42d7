' Report-control service capability that adds a bufMode value and a bufConf flag to the max from
' tServiceWithMax. Each setter stores its value and marks a specified flag. The read-only
' XxxSpecified properties report those flags and do not appear in the XML.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tServiceConfReportControl
    Inherits tServiceWithMax
    
    ''' <summary>
    ''' Not set in the constructor, so it starts at the bufMode enum's zero value; check
    ''' BufModeSpecified before relying on it.
    ''' </summary>
    Private p_attribute_bufMode As bufMode
    
    Private p_attribute_bufMode_specified As Boolean
    
    Private p_attribute_bufConf As Boolean
    
    Private p_attribute_bufConf_specified As Boolean
    
    Public Sub New()
        MyBase.New
        Me.p_attribute_bufMode_specified = false
        ' bufConf defaults to False and, like bufMode, only counts as given once its setter has
        ' run.
        Me.p_attribute_bufConf = false
        Me.p_attribute_bufConf_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("bufMode")> _
    Public Property BufMode() As bufMode
        Get
            Return Me.p_attribute_bufMode
        End Get
        Set
            Me.p_attribute_bufMode = value
            Me.p_attribute_bufMode_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property BufModeSpecified() As Boolean
        Get
            Return Me.p_attribute_bufMode_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("bufConf")> _
    Public Property BufConf() As Boolean
        Get
            Return Me.p_attribute_bufConf
        End Get
        Set
            Me.p_attribute_bufConf = value
            Me.p_attribute_bufConf_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property BufConfSpecified() As Boolean
        Get
            Return Me.p_attribute_bufConf_specified
        End Get
    End Property
End Class
End Namespace
