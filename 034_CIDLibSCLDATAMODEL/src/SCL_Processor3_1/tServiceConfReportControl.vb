' Adds bufMode and bufConf attributes to the max attribute inherited from tServiceWithMax, for XML
' serialization. Each attribute has a presence flag that its setter raises.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServiceConfReportControl
    Inherits tServiceWithMax

    ''' <summary>
    ''' bufMode has no initializer, so it holds the bufMode enum's zero value until set;
    ''' BufModeSpecified tells whether a value was assigned.
    ''' </summary>
    Private p_attribute_bufMode As bufMode
    Private p_attribute_bufMode_specified As Boolean = False
    ''' <summary>
    ''' bufConf reads False when absent, the same as an explicit false; only its flag separates the
    ''' two.
    ''' </summary>
    Private p_attribute_bufConf As Boolean = False
    Private p_attribute_bufConf_specified As Boolean = False

    <XmlAttribute("bufMode")>
    Public Property BufMode As bufMode
        Get
            Return p_attribute_bufMode
        End Get
        Set(value As bufMode)
            p_attribute_bufMode = value
            p_attribute_bufMode_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property BufModeSpecified As Boolean
        Get
            Return (p_attribute_bufMode_specified)
        End Get
    End Property
    <XmlAttribute("bufConf")>
    Public Property BufConf As Boolean
        Get
            Return p_attribute_bufConf
        End Get
        Set(value As Boolean)
            p_attribute_bufConf = value
            p_attribute_bufConf_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property BufConfSpecified As Boolean
        Get
            Return (p_attribute_bufConf_specified)
        End Get
    End Property
End Class
End Namespace
