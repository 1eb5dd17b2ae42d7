' Defines classes that System.Xml.Serialization maps to and from an SCL document, with SCL as the
' root element and the others as nested elements, text-bearing elements and groups of flags.
' Attributes on each property choose element, attribute or text form and, where given, the
' namespace. Optional Boolean and enum attributes keep a private value plus a _specified flag.
' Constructors set defaults with the flags false, and each setter raises its flag, so a value
' assigned in code or read from XML reports True through its read-only ...Specified property, the
' name XmlSerializer looks for when deciding whether to write an optional member. Option Strict On
' forbids implicit narrowing conversions and late binding throughout.
Option Strict On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion

''' <summary>
''' Holds five Boolean authentication options, written as unqualified XML attributes. Each option
''' pairs its value with a flag telling whether it was ever assigned.
''' </summary>
Public Class Authentication
    
    ''' <summary>
    ''' True from the constructor, so None reads True even when a document leaves the attribute out.
    ''' </summary>
    Private p_attribute_none As Boolean
    
    ''' <summary>
    ''' Raised only by the None setter; nothing here lowers it again, not even assigning the default
    ''' back.
    ''' </summary>
    Private p_attribute_none_specified As Boolean
    
    Private p_attribute_password As Boolean
    
    Private p_attribute_password_specified As Boolean
    
    Private p_attribute_weak As Boolean
    
    Private p_attribute_weak_specified As Boolean
    
    Private p_attribute_strong As Boolean
    
    Private p_attribute_strong_specified As Boolean
    
    Private p_attribute_certificate As Boolean
    
    Private p_attribute_certificate_specified As Boolean
    
    Public Sub New()
        
        MyBase.New
        ' none is the only option here that defaults to True. A fresh object reads None = True and
        ' Password = False, with every ...Specified still False.
        Me.p_attribute_none = true
        Me.p_attribute_none_specified = false
        Me.p_attribute_password = false
        Me.p_attribute_password_specified = false
        Me.p_attribute_weak = false
        Me.p_attribute_weak_specified = false
        Me.p_attribute_strong = false
        Me.p_attribute_strong_specified = false
        Me.p_attribute_certificate = false
        Me.p_attribute_certificate_specified = false
        
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("none")>  _
    Public Property None() As Boolean
        
        Get
            Return Me.p_attribute_none
        End Get
        
        Set
            Me.p_attribute_none = value
            ' Raising the flag here is what tells an explicit None = True from the constructor
            ' default. Both read True, but only the assignment makes NoneSpecified True.
            Me.p_attribute_none_specified = true
        End Set
        
    End Property
    
    ''' <summary>
    ''' XmlIgnore keeps the flag from becoming an XML member of its own. Being read-only, it can
    ''' only be raised through the matching setter.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property NoneSpecified() As Boolean
        
        Get
            Return Me.p_attribute_none_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("password")>  _
    Public Property Password() As Boolean
        
        Get
            Return Me.p_attribute_password
        End Get
        
        Set
            Me.p_attribute_password = value
            Me.p_attribute_password_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property PasswordSpecified() As Boolean
        
        Get
            Return Me.p_attribute_password_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("weak")>  _
    Public Property Weak() As Boolean
        
        Get
            Return Me.p_attribute_weak
        End Get
        
        Set
            Me.p_attribute_weak = value
            Me.p_attribute_weak_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property WeakSpecified() As Boolean
        
        Get
            Return Me.p_attribute_weak_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("strong")>  _
    Public Property Strong() As Boolean
        
        Get
            Return Me.p_attribute_strong
        End Get
        
        Set
            Me.p_attribute_strong = value
            Me.p_attribute_strong_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property StrongSpecified() As Boolean
        
        Get
            Return Me.p_attribute_strong_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("certificate")>  _
    Public Property Certificate() As Boolean
        
        Get
            Return Me.p_attribute_certificate
        End Get
        
        Set
            Me.p_attribute_certificate = value
            Me.p_attribute_certificate_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property CertificateSpecified() As Boolean
        
        Get
            Return Me.p_attribute_certificate_specified
        End Get
        
    End Property
    
End Class

''' <summary>
''' Wraps a sequence of Hitem child elements. Because XmlElement sits on an array, each entry is
''' written as a sibling Hitem element with no wrapper element, and a Nothing array writes none.
''' </summary>
Public Class History
    
    Private p_element_hitem() As tHitem
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute("Hitem", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Hitem() As tHitem()
        
        Get
            Return Me.p_element_hitem
        End Get
        
        Set
            Me.p_element_hitem = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Models an element whose text is an IED name, with optional string attributes that locate an
''' access point, logical device and logical node. Every attribute here is namespace-qualified with
''' the SCL namespace, unlike the unqualified flags in Authentication. An attribute left as Nothing
''' is simply not written.
''' </summary>
Public Class IEDName
    
    Private p_attribute_apRef As String
    
    Private p_attribute_ldInst As String
    
    Private p_attribute_prefix As String
    
    Private p_attribute_lnClass As String
    
    Private p_attribute_lnInst As String
    
    Private p_element_value As String
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("apRef", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ApRef() As String
        
        Get
            Return Me.p_attribute_apRef
        End Get
        
        Set
            Me.p_attribute_apRef = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LdInst() As String
        
        Get
            Return Me.p_attribute_ldInst
        End Get
        
        Set
            Me.p_attribute_ldInst = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Prefix() As String
        
        Get
            Return Me.p_attribute_prefix
        End Get
        
        Set
            Me.p_attribute_prefix = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LnClass() As String
        
        Get
            Return Me.p_attribute_lnClass
        End Get
        
        Set
            Me.p_attribute_lnClass = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LnInst() As String
        
        Get
            Return Me.p_attribute_lnInst
        End Get
        
        Set
            Me.p_attribute_lnInst = value
        End Set
        
    End Property
    
    ''' <summary>
    ''' XmlText puts the value in the element's own text rather than in a child element. DataType
    ''' Name binds it to the XML Schema Name type instead of plain string.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="Name")>  _
    Public Property Value() As String
        
        Get
            Return Me.p_element_value
        End Get
        
        Set
            Me.p_element_value = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Holds eight Boolean report options, each following the same value-plus-specified pattern as
''' Authentication.
''' </summary>
Public Class OptFields
    
    Private p_attribute_seqNum As Boolean
    
    Private p_attribute_seqNum_specified As Boolean
    
    Private p_attribute_timeStamp As Boolean
    
    Private p_attribute_timeStamp_specified As Boolean
    
    Private p_attribute_dataSet As Boolean
    
    Private p_attribute_dataSet_specified As Boolean
    
    Private p_attribute_reasonCode As Boolean
    
    Private p_attribute_reasonCode_specified As Boolean
    
    Private p_attribute_dataRef As Boolean
    
    Private p_attribute_dataRef_specified As Boolean
    
    Private p_attribute_entryID As Boolean
    
    Private p_attribute_entryID_specified As Boolean
    
    Private p_attribute_configRef As Boolean
    
    Private p_attribute_configRef_specified As Boolean
    
    Private p_attribute_bufOvfl As Boolean
    
    Private p_attribute_bufOvfl_specified As Boolean
    
    Public Sub New()
        
        MyBase.New
        Me.p_attribute_seqNum = false
        Me.p_attribute_seqNum_specified = false
        Me.p_attribute_timeStamp = false
        Me.p_attribute_timeStamp_specified = false
        Me.p_attribute_dataSet = false
        Me.p_attribute_dataSet_specified = false
        Me.p_attribute_reasonCode = false
        Me.p_attribute_reasonCode_specified = false
        Me.p_attribute_dataRef = false
        Me.p_attribute_dataRef_specified = false
        Me.p_attribute_entryID = false
        Me.p_attribute_entryID_specified = false
        Me.p_attribute_configRef = false
        Me.p_attribute_configRef_specified = false
        ' bufOvfl is the only option here that defaults to True. A fresh object reads BufOvfl =
        ' True and SeqNum = False, with BufOvflSpecified still False until the setter runs.
        Me.p_attribute_bufOvfl = true
        Me.p_attribute_bufOvfl_specified = false
        
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("seqNum")>  _
    Public Property SeqNum() As Boolean
        
        Get
            Return Me.p_attribute_seqNum
        End Get
        
        Set
            Me.p_attribute_seqNum = value
            Me.p_attribute_seqNum_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SeqNumSpecified() As Boolean
        
        Get
            Return Me.p_attribute_seqNum_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("timeStamp")>  _
    Public Property TimeStamp() As Boolean
        
        Get
            Return Me.p_attribute_timeStamp
        End Get
        
        Set
            Me.p_attribute_timeStamp = value
            Me.p_attribute_timeStamp_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property TimeStampSpecified() As Boolean
        
        Get
            Return Me.p_attribute_timeStamp_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("dataSet")>  _
    Public Property DataSet() As Boolean
        
        Get
            Return Me.p_attribute_dataSet
        End Get
        
        Set
            Me.p_attribute_dataSet = value
            Me.p_attribute_dataSet_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DataSetSpecified() As Boolean
        
        Get
            Return Me.p_attribute_dataSet_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("reasonCode")>  _
    Public Property ReasonCode() As Boolean
        
        Get
            Return Me.p_attribute_reasonCode
        End Get
        
        Set
            Me.p_attribute_reasonCode = value
            Me.p_attribute_reasonCode_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property ReasonCodeSpecified() As Boolean
        
        Get
            Return Me.p_attribute_reasonCode_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("dataRef")>  _
    Public Property DataRef() As Boolean
        
        Get
            Return Me.p_attribute_dataRef
        End Get
        
        Set
            Me.p_attribute_dataRef = value
            Me.p_attribute_dataRef_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DataRefSpecified() As Boolean
        
        Get
            Return Me.p_attribute_dataRef_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("entryID")>  _
    Public Property EntryID() As Boolean
        
        Get
            Return Me.p_attribute_entryID
        End Get
        
        Set
            Me.p_attribute_entryID = value
            Me.p_attribute_entryID_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property EntryIDSpecified() As Boolean
        
        Get
            Return Me.p_attribute_entryID_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("configRef")>  _
    Public Property ConfigRef() As Boolean
        
        Get
            Return Me.p_attribute_configRef
        End Get
        
        Set
            Me.p_attribute_configRef = value
            Me.p_attribute_configRef_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property ConfigRefSpecified() As Boolean
        
        Get
            Return Me.p_attribute_configRef_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("bufOvfl")>  _
    Public Property BufOvfl() As Boolean
        
        Get
            Return Me.p_attribute_bufOvfl
        End Get
        
        Set
            Me.p_attribute_bufOvfl = value
            ' Assigning True explicitly still raises the flag, even though it equals the default.
            Me.p_attribute_bufOvfl_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property BufOvflSpecified() As Boolean
        
        Get
            Return Me.p_attribute_bufOvfl_specified
        End Get
        
    End Property
    
End Class

''' <summary>
''' Models a text element carrying a protocol value. MustUnderstand has no ...Specified partner, so
''' its value, False unless set, is written every time the object is serialized.
''' </summary>
Public Class Protocol
    
    Private p_attribute_mustUnderstand As Boolean
    
    Private p_element_value As String
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("mustUnderstand")>  _
    Public Property MustUnderstand() As Boolean
        
        Get
            Return Me.p_attribute_mustUnderstand
        End Get
        
        Set
            Me.p_attribute_mustUnderstand = value
        End Set
        
    End Property
    
    ''' <summary>
    ''' Element text typed as the XML Schema normalizedString.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="normalizedString")>  _
    Public Property Value() As String
        
        Get
            Return Me.p_element_value
        End Get
        
        Set
            Me.p_element_value = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Has the same members and mapping as Protocol but is a separate type, so the two cannot be
''' assigned to each other.
''' </summary>
Public Class Protocol1
    
    Private p_attribute_mustUnderstand As Boolean
    
    Private p_element_value As String
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("mustUnderstand")>  _
    Public Property MustUnderstand() As Boolean
        
        Get
            Return Me.p_attribute_mustUnderstand
        End Get
        
        Set
            Me.p_attribute_mustUnderstand = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlTextAttribute(DataType:="normalizedString")>  _
    Public Property Value() As String
        
        Get
            Return Me.p_element_value
        End Get
        
        Set
            Me.p_element_value = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Wraps one unsigned number. Value carries no serialization attribute, so XmlSerializer maps it as
''' a child element named Value rather than as text content. UInteger keeps it at zero or above, and
''' it is 0 by default.
''' </summary>
Public Class SamplesPerSec
    
    Private p_value As UInteger
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    Public Property Value() As UInteger
        
        Get
            Return Me.p_value
        End Get
        
        Set
            Me.p_value = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Root of the model: XmlRoot makes a serialized instance an SCL element in the SCL namespace.
''' Deserializing a document with a different root name or namespace fails for this type.
''' </summary>
<System.Xml.Serialization.XmlRootAttribute("SCL", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
Public Class SCL
    Inherits tBaseElement

    Private p_attribute_version As String

    Private p_attribute_revision As String

    Private p_element_header As tHeader

    Private p_element_substation() As tSubstation

    Private p_element_communication As tCommunication

    ''' <summary>
    ''' Each tIED here is the kind of object cIEDHelper.RenameIED renames. That method only edits
    ''' strings under the IED's own access points, not anything held elsewhere in this root.
    ''' </summary>
    Private p_element_ied() As tIED

    Private p_element_datatypetemplates As tDataTypeTemplates

    ''' <summary>
    ''' Leaves every member declared here as Nothing. XmlSerializer omits Nothing elements and
    ''' attributes, so only the members filled in by the caller appear.
    ''' </summary>
    Public Sub New()

        MyBase.New()
    End Sub

    ''' <summary>
    ''' Version and revision are namespace-qualified strings. They are kept as text, so no numeric
    ''' parsing or range check happens here.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("version", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Version() As String

        Get
            Return Me.p_attribute_version
        End Get

        Set(value As String)
            Me.p_attribute_version = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute("revision", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Revision() As String

        Get
            Return Me.p_attribute_revision
        End Get

        Set(value As String)
            Me.p_attribute_revision = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Header", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Header() As tHeader

        Get
            Return Me.p_element_header
        End Get

        Set(value As tHeader)
            Me.p_element_header = value
        End Set
    End Property

    ''' <summary>
    ''' Substation and IED are arrays marked with XmlElement, so each entry becomes a repeated
    ''' sibling element directly under SCL with no wrapper.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Substation", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Substation() As tSubstation()

        Get
            Return Me.p_element_substation
        End Get

        Set(value As tSubstation())
            Me.p_element_substation = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Communication", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Communication() As tCommunication

        Get
            Return Me.p_element_communication
        End Get

        Set(value As tCommunication)
            Me.p_element_communication = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("IED", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property IED() As tIED()

        Get
            Return Me.p_element_ied
        End Get

        Set(value As tIED())
            Me.p_element_ied = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("DataTypeTemplates", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DataTypeTemplates() As tDataTypeTemplates

        Get
            Return Me.p_element_datatypetemplates
        End Get

        Set(value As tDataTypeTemplates)
            Me.p_element_datatypetemplates = value
        End Set
    End Property

End Class

''' <summary>
''' Same shape as SamplesPerSec: one unsigned number mapped as a child element named Value, 0 by
''' default.
''' </summary>
Public Class SecPerSamples
    
    Private p_value As UInteger
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    Public Property Value() As UInteger
        
        Get
            Return Me.p_value
        End Get
        
        Set
            Me.p_value = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Holds two optional child elements of type tServiceYesNo. Either one left as Nothing is omitted
''' from the output, and it stays Nothing if the document lacks it.
''' </summary>
Public Class SettingGroups
    
    Private p_element_sgedit As tServiceYesNo
    
    Private p_element_confsg As tServiceYesNo
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    <System.Xml.Serialization.XmlElementAttribute("SGEdit", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SGEdit() As tServiceYesNo
        
        Get
            Return Me.p_element_sgedit
        End Get
        
        Set
            Me.p_element_sgedit = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfSG", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConfSG() As tServiceYesNo
        
        Get
            Return Me.p_element_confsg
        End Get
        
        Set
            Me.p_element_confsg = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Same shape as SamplesPerSec and SecPerSamples: a UInteger in a Value child element, 0 by
''' default.
''' </summary>
Public Class SmpRate
    
    Private p_value As UInteger
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
    Public Property Value() As UInteger
        
        Get
            Return Me.p_value
        End Get
        
        Set
            Me.p_value = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Holds six Boolean sampled value options in the same value-plus-specified pattern. All six
''' default to False.
''' </summary>
Public Class SmvOpts
    
    Private p_attribute_refreshTime As Boolean
    
    Private p_attribute_refreshTime_specified As Boolean
    
    Private p_attribute_sampleSynchronized As Boolean
    
    Private p_attribute_sampleSynchronized_specified As Boolean
    
    Private p_attribute_sampleRate As Boolean
    
    Private p_attribute_sampleRate_specified As Boolean
    
    Private p_attribute_dataSet As Boolean
    
    Private p_attribute_dataSet_specified As Boolean
    
    Private p_attribute_security As Boolean
    
    Private p_attribute_security_specified As Boolean
    
    Private p_attribute_timestamp As Boolean
    
    Private p_attribute_timestamp_specified As Boolean
    
    Public Sub New()
        
        MyBase.New
        Me.p_attribute_refreshTime = false
        Me.p_attribute_refreshTime_specified = false
        ' The sampleSynchronized value itself is not assigned here and stays at the Boolean
        ' default of False, so it still matches the other five defaults.
        Me.p_attribute_sampleSynchronized_specified = false
        Me.p_attribute_sampleRate = false
        Me.p_attribute_sampleRate_specified = false
        Me.p_attribute_dataSet = false
        Me.p_attribute_dataSet_specified = false
        Me.p_attribute_security = false
        Me.p_attribute_security_specified = false
        Me.p_attribute_timestamp = false
        Me.p_attribute_timestamp_specified = false
        
    End Sub
    
    <System.Xml.Serialization.XmlAttributeAttribute("refreshTime")>  _
    Public Property RefreshTime() As Boolean
        
        Get
            Return Me.p_attribute_refreshTime
        End Get
        
        Set
            Me.p_attribute_refreshTime = value
            Me.p_attribute_refreshTime_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property RefreshTimeSpecified() As Boolean
        
        Get
            Return Me.p_attribute_refreshTime_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("sampleSynchronized")>  _
    Public Property SampleSynchronized() As Boolean
        
        Get
            Return Me.p_attribute_sampleSynchronized
        End Get
        
        Set
            Me.p_attribute_sampleSynchronized = value
            ' As in the other setters, the flag is raised whatever value is assigned.
            Me.p_attribute_sampleSynchronized_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SampleSynchronizedSpecified() As Boolean
        
        Get
            Return Me.p_attribute_sampleSynchronized_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("sampleRate")>  _
    Public Property SampleRate() As Boolean
        
        Get
            Return Me.p_attribute_sampleRate
        End Get
        
        Set
            Me.p_attribute_sampleRate = value
            Me.p_attribute_sampleRate_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SampleRateSpecified() As Boolean
        
        Get
            Return Me.p_attribute_sampleRate_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("dataSet")>  _
    Public Property DataSet() As Boolean
        
        Get
            Return Me.p_attribute_dataSet
        End Get
        
        Set
            Me.p_attribute_dataSet = value
            Me.p_attribute_dataSet_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DataSetSpecified() As Boolean
        
        Get
            Return Me.p_attribute_dataSet_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("security")>  _
    Public Property Security() As Boolean
        
        Get
            Return Me.p_attribute_security
        End Get
        
        Set
            Me.p_attribute_security = value
            Me.p_attribute_security_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SecuritySpecified() As Boolean
        
        Get
            Return Me.p_attribute_security_specified
        End Get
        
    End Property
    
    ''' <summary>
    ''' The XML attribute name here is all lower case, "timestamp", unlike "timeStamp" in OptFields.
    ''' XML names are case-sensitive, so each class reads only its own spelling.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("timestamp")>  _
    Public Property Timestamp() As Boolean
        
        Get
            Return Me.p_attribute_timestamp
        End Get
        
        Set
            Me.p_attribute_timestamp = value
            Me.p_attribute_timestamp_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property TimestampSpecified() As Boolean
        
        Get
            Return Me.p_attribute_timestamp_specified
        End Get
        
    End Property
    
End Class

''' <summary>
''' Base for conducting equipment that adds Terminal and SubEquipment arrays to tEquipment. Being
''' MustInherit with a Protected constructor, it cannot be created directly, so serialization works
''' through concrete derived classes.
''' </summary>
Public MustInherit Class tAbstractConductingEquipment
    Inherits tEquipment
    
    Private p_element_terminal() As tTerminal
    
    Private p_element_subequipment() As tSubEquipment
    
    Protected Sub New()
        
        MyBase.New
        
    End Sub
    
    ''' <summary>
    ''' Each array entry is written as a sibling Terminal or SubEquipment element. A Nothing array
    ''' writes none of them.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Terminal", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Terminal() As tTerminal()
        
        Get
            Return Me.p_element_terminal
        End Get
        
        Set
            Me.p_element_terminal = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SubEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SubEquipment() As tSubEquipment()
        
        Get
            Return Me.p_element_subequipment
        End Get
        
        Set
            Me.p_element_subequipment = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Shared base for data attribute definitions. It adds name, addressing, type, value kind, count
''' and import flags, plus a list of Val elements, to tUnNaming, and it is only created through
''' derived classes.
''' </summary>
Public MustInherit Class tAbstractDataAttribute
    Inherits tUnNaming
    
    Private p_attribute_name As String
    
    Private p_attribute_sAddr As String
    
    Private p_attribute_bType As String
    
    Private p_attribute_valKind As tValKindEnum
    
    Private p_attribute_valKind_specified As Boolean
    
    Private p_attribute_type As String
    
    ''' <summary>
    ''' Count is kept as a string, not a number, so "0" and any other text pass through unparsed.
    ''' The constructor defaults it to "0" with CountSpecified False.
    ''' </summary>
    Private p_attribute_count As String
    
    Private p_attribute_count_specified As Boolean
    
    Private p_attribute_valImport As Boolean
    
    Private p_attribute_valImport_specified As Boolean
    
    Private p_element_val() As tVal
    
    Protected Sub New()
        
        MyBase.New
        ' valKind defaults to tValKindEnum.Set and valImport to False. Both stay unspecified until
        ' their setters run.
        Me.p_attribute_valKind = tValKindEnum.Set
        Me.p_attribute_valKind_specified = false
        Me.p_attribute_count = "0"
        Me.p_attribute_count_specified = false
        Me.p_attribute_valImport = false
        Me.p_attribute_valImport_specified = false
        
    End Sub
    
    ''' <summary>
    ''' name, bType, valKind, type and count are namespace-qualified with the SCL namespace, while
    ''' sAddr and valImport are written without a namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Name() As String
        
        Get
            Return Me.p_attribute_name
        End Get
        
        Set
            Me.p_attribute_name = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("sAddr")>  _
    Public Property SAddr() As String
        
        Get
            Return Me.p_attribute_sAddr
        End Get
        
        Set
            Me.p_attribute_sAddr = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("bType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property BType() As String
        
        Get
            Return Me.p_attribute_bType
        End Get
        
        Set
            Me.p_attribute_bType = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("valKind", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ValKind() As tValKindEnum
        
        Get
            Return Me.p_attribute_valKind
        End Get
        
        Set
            Me.p_attribute_valKind = value
            Me.p_attribute_valKind_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property ValKindSpecified() As Boolean
        
        Get
            Return Me.p_attribute_valKind_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Type() As String
        
        Get
            Return Me.p_attribute_type
        End Get
        
        Set
            Me.p_attribute_type = value
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("count", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Count() As String
        
        Get
            Return Me.p_attribute_count
        End Get
        
        Set
            Me.p_attribute_count = value
            ' The count setter raises CountSpecified even when the string assigned is the default
            ' "0".
            Me.p_attribute_count_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property CountSpecified() As Boolean
        
        Get
            Return Me.p_attribute_count_specified
        End Get
        
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("valImport")>  _
    Public Property ValImport() As Boolean
        
        Get
            Return Me.p_attribute_valImport
        End Get
        
        Set
            Me.p_attribute_valImport = value
            Me.p_attribute_valImport_specified = true
        End Set
        
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property ValImportSpecified() As Boolean
        
        Get
            Return Me.p_attribute_valImport_specified
        End Get
        
    End Property
    
    ''' <summary>
    ''' Each tVal entry is written as a sibling Val element, in array order.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Val", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Val() As tVal()
        
        Get
            Return Me.p_element_val
        End Get
        
        Set
            Me.p_element_val = value
        End Set
        
    End Property
    
End Class

''' <summary>
''' Adds no members of its own. Its XML content comes entirely from tAnyContentFromOtherNamespace.
''' </summary>
Public Class tAccessControl
    Inherits tAnyContentFromOtherNamespace
    
    Public Sub New()
        
        MyBase.New
        
    End Sub
    
End Class

End Namespace
