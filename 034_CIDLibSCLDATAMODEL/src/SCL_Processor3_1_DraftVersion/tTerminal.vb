' Holds a terminal's link data as six string attributes: its name, a connectivityNode reference,
' and the substation, voltage level, bay and node name parts. All six are qualified with the SCL
' namespace and have no specified flags or validation. The class does not cross-check
' connectivityNode against the four name parts.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tTerminal
    Inherits tUnNaming
    
    Private p_attribute_name As String
    
    ''' <summary>
    ''' Stored exactly as given; any path structure inside the string is not parsed here.
    ''' </summary>
    Private p_attribute_connectivityNode As String
    
    Private p_attribute_substationName As String
    
    Private p_attribute_voltageLevelName As String
    
    Private p_attribute_bayName As String
    
    Private p_attribute_cNodeName As String
    
    Public Sub New()
        MyBase.New
        ' Only name is initialised, so it is never Nothing on a new object and is written even if
        ' never assigned; the other five stay Nothing and are omitted until set.
        Me.p_attribute_name = ""
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("name", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property Name() As String
        Get
            Return Me.p_attribute_name
        End Get
        Set
            Me.p_attribute_name = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("connectivityNode", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property ConnectivityNode() As String
        Get
            Return Me.p_attribute_connectivityNode
        End Get
        Set
            Me.p_attribute_connectivityNode = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("substationName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SubstationName() As String
        Get
            Return Me.p_attribute_substationName
        End Get
        Set
            Me.p_attribute_substationName = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("voltageLevelName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property VoltageLevelName() As String
        Get
            Return Me.p_attribute_voltageLevelName
        End Get
        Set
            Me.p_attribute_voltageLevelName = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("bayName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property BayName() As String
        Get
            Return Me.p_attribute_bayName
        End Get
        Set
            Me.p_attribute_bayName = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("cNodeName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property CNodeName() As String
        Get
            Return Me.p_attribute_cNodeName
        End Get
        Set
            Me.p_attribute_cNodeName = value
        End Set
    End Property
End Class
End Namespace
