' Holds sampled-value service settings as XML-serializable data: three repeated child elements and
' four attributes, on top of the cbName and datSet attributes inherited from tServiceSettings.
' Each attribute has a private flag that starts false in the constructor and is set true only by
' the property setter. Values read during deserialization go through those setters, so they mark
' the flag just as an explicit assignment does. The read-only XxxSpecified properties expose the
' flags to callers, and XmlIgnore keeps them out of the XML.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSMVSettings
    Inherits tServiceSettings
    
    ''' <summary>
    ''' Backing arrays for repeated child elements. Nothing means no such element is written, and
    ''' each array entry becomes one element with no wrapper element around the group.
    ''' </summary>
    Private p_element_smprate() As SmpRate
    
    Private p_element_samplespersec() As SamplesPerSec
    
    Private p_element_secpersamples() As SecPerSamples
    
    ''' <summary>
    ''' Each attribute value is paired with a _specified flag that can go from false to true but is
    ''' never reset here.
    ''' </summary>
    Private p_attribute_svID As tServiceSettingsEnum
    
    Private p_attribute_svID_specified As Boolean
    
    Private p_attribute_optFields As tServiceSettingsEnum
    
    Private p_attribute_optFields_specified As Boolean
    
    Private p_attribute_smpRate As tServiceSettingsEnum
    
    Private p_attribute_smpRate_specified As Boolean
    
    Private p_attribute_samplesPerSec As Boolean
    
    Private p_attribute_samplesPerSec_specified As Boolean
    
    ''' <summary>
    ''' Sets every enum attribute to Fix and samplesPerSec to False, and clears all flags, so a new
    ''' object reports no explicitly given attributes.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.p_attribute_svID = tServiceSettingsEnum.Fix
        Me.p_attribute_svID_specified = false
        Me.p_attribute_optFields = tServiceSettingsEnum.Fix
        Me.p_attribute_optFields_specified = false
        Me.p_attribute_smpRate = tServiceSettingsEnum.Fix
        Me.p_attribute_smpRate_specified = false
        Me.p_attribute_samplesPerSec = false
        Me.p_attribute_samplesPerSec_specified = false
    End Sub
    
    ''' <summary>
    ''' The SmpRate element array is exposed as SampleRate, while SmpRate further down is the
    ''' smpRate attribute property; keep the two apart when editing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SmpRate", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SampleRate() As SmpRate()
        Get
            Return Me.p_element_smprate
        End Get
        Set
            Me.p_element_smprate = value
        End Set
    End Property
    
    ''' <summary>
    ''' SamplesPerSecond holds the SamplesPerSec elements; the SamplesPerSec property further down
    ''' is the Boolean attribute, not this array.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SamplesPerSec", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SamplesPerSecond() As SamplesPerSec()
        Get
            Return Me.p_element_samplespersec
        End Get
        Set
            Me.p_element_samplespersec = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SecPerSamples", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SecPerSamples() As SecPerSamples()
        Get
            Return Me.p_element_secpersamples
        End Get
        Set
            Me.p_element_secpersamples = value
        End Set
    End Property
    
    ''' <summary>
    ''' Namespace-qualified attribute, so XmlSerializer writes it in the SCL namespace rather than
    ''' as a plain unqualified attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("svID", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SvID() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_svID
        End Get
        Set
            ' Assigning any value, even the default Fix, sets the flag, so callers can tell an
            ' explicit value from the constructor default.
            Me.p_attribute_svID = value
            Me.p_attribute_svID_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property SvIDSpecified() As Boolean
        Get
            Return Me.p_attribute_svID_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("optFields", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property OptFields() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_optFields
        End Get
        Set
            Me.p_attribute_optFields = value
            Me.p_attribute_optFields_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property OptFieldsSpecified() As Boolean
        Get
            Return Me.p_attribute_optFields_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("smpRate", [Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
    Public Property SmpRate() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_smpRate
        End Get
        Set
            Me.p_attribute_smpRate = value
            Me.p_attribute_smpRate_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property SmpRateSpecified() As Boolean
        Get
            Return Me.p_attribute_smpRate_specified
        End Get
    End Property
    
    ''' <summary>
    ''' Unlike the three enum attributes above, this one has no Namespace argument, so it is read
    ''' and written unqualified.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("samplesPerSec")> _
    Public Property SamplesPerSec() As Boolean
        Get
            Return Me.p_attribute_samplesPerSec
        End Get
        Set
            Me.p_attribute_samplesPerSec = value
            Me.p_attribute_samplesPerSec_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property SamplesPerSecSpecified() As Boolean
        Get
            Return Me.p_attribute_samplesPerSec_specified
        End Get
    End Property
End Class
End Namespace
