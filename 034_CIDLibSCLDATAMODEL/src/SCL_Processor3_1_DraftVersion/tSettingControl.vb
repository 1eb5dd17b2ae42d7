' Setting-group control data on top of tUnNaming: numOfSGs and actSG kept as strings, plus an
' optional resvTms number whose specified flag only its setter raises.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSettingControl
    Inherits tUnNaming
    
    ''' <summary>
    ''' Stored as text with no parsing or range check; when left as Nothing, the attribute is
    ''' omitted.
    ''' </summary>
    Private p_attribute_numOfSGs As String
    
    Private p_attribute_actSG As String
    
    Private p_attribute_resvTms As UShort
    
    Private p_attribute_resvTms_specified As Boolean
    
    Public Sub New()
        MyBase.New
        ' actSG starts as the string "1", so it is always written unless set to Nothing.
        Me.p_attribute_actSG = "1"
        Me.p_attribute_resvTms_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("numOfSGs")> _
    Public Property NumOfSGs() As String
        Get
            Return Me.p_attribute_numOfSGs
        End Get
        Set
            Me.p_attribute_numOfSGs = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("actSG")> _
    Public Property ActSG() As String
        Get
            Return Me.p_attribute_actSG
        End Get
        Set
            Me.p_attribute_actSG = value
        End Set
    End Property
    
    ''' <summary>
    ''' UShort limits resvTms to 0 through 65535; a larger value in the XML makes deserialization
    ''' fail.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("resvTms")> _
    Public Property ResvTms() As UShort
        Get
            Return Me.p_attribute_resvTms
        End Get
        Set
            Me.p_attribute_resvTms = value
            Me.p_attribute_resvTms_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property ResvTmsSpecified() As Boolean
        Get
            Return Me.p_attribute_resvTms_specified
        End Get
    End Property
End Class
End Namespace
