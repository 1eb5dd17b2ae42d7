' Abstract base for service-settings types such as tSMVSettings, supplying the shared cbName and
' datSet attributes. Both attributes default to Fix and have specified flags that only their
' setters raise. Derived classes inherit this pattern of tracking which values were actually
' assigned.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public MustInherit Class tServiceSettings
    
    ''' <summary>
    ''' cbName uses tServiceSettingsNoDynEnum while datSet uses tServiceSettingsEnum, so the two
    ''' attributes accept different sets of values.
    ''' </summary>
    Private p_attribute_cbName As tServiceSettingsNoDynEnum
    
    Private p_attribute_cbName_specified As Boolean
    
    Private p_attribute_datSet As tServiceSettingsEnum
    
    Private p_attribute_datSet_specified As Boolean
    
    ''' <summary>
    ''' Protected because the class is MustInherit; only subclass constructors reach it through
    ''' MyBase.New.
    ''' </summary>
    Protected Sub New()
        MyBase.New
        Me.p_attribute_cbName = tServiceSettingsNoDynEnum.Fix
        Me.p_attribute_cbName_specified = false
        Me.p_attribute_datSet = tServiceSettingsEnum.Fix
        Me.p_attribute_datSet_specified = false
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("cbName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property CbName() As tServiceSettingsNoDynEnum
        Get
            Return Me.p_attribute_cbName
        End Get
        Set
            Me.p_attribute_cbName = value
            Me.p_attribute_cbName_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property CbNameSpecified() As Boolean
        Get
            Return Me.p_attribute_cbName_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("datSet", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property DatSet() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_datSet
        End Get
        Set
            Me.p_attribute_datSet = value
            Me.p_attribute_datSet_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property DatSetSpecified() As Boolean
        Get
            Return Me.p_attribute_datSet_specified
        End Get
    End Property
End Class
End Namespace
