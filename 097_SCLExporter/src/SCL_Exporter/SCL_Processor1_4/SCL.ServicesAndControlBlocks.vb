' Maps SCL communication capability settings, access points, servers, data references and control
' blocks onto classes that XmlSerializer reads and writes in the IEC 61850 SCL namespace; the file
' is compiled only when the Config constant is 5 or less. Most optional attributes use one
' pattern: a property whose setter also raises a public Boolean XxxSpecified field marked
' XmlIgnore, and the serializer writes the attribute only while that flag is True. Plain public
' fields with no flag, as in tLogSettings, tSMVSettings, tLN, tAssociation and tSettingControl,
' are written whenever they are not Nothing, which for the value-typed ones means on every
' serialization. Abstract bases name their derived classes with XmlInclude, so a member typed as
' the base can hold and round-trip any of them.
Imports System.Xml.Serialization
#If Config <= 5 Then
Namespace SCL_Exporter.SCL_Processor1_4


#Region " Communication "

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tReportSettings
        Inherits tServiceSettings

        ''' <summary>
        ''' Written as rptID only after something assigns this property, because only the setter
        ''' raises ReportIdentifierSpecified. Deserializing a file that carries rptID also goes
        ''' through the setter, so a read-then-write round trip keeps the attribute.
        ''' </summary>
        <XmlAttribute("rptID")>
        Public Property ReportIdentifier() As tServiceSettingsEnum
            Get
                Return m_ReportIdentifier
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' The flag is raised before the value is stored and regardless of it, so assigning
                ' Fix, the same value already held, still makes rptID appear in the output. The
                ' only way to drop the attribute again is to set ReportIdentifierSpecified back to
                ' False directly.
                ReportIdentifierSpecified = True
                m_ReportIdentifier = value
            End Set
        End Property
        ''' <remarks/>
        <XmlIgnoreAttribute()>
        Public ReportIdentifierSpecified As Boolean = False
        ''' <summary>
        ''' Value the getter returns before any assignment or deserialization; while the flag is
        ''' still False it stays in memory only and is not serialized.
        ''' </summary>
        Private m_ReportIdentifier As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        ''' <remarks/>
        <XmlAttribute("optFields")>
        Public Property OptionFields() As tServiceSettingsEnum
            Get
                Return m_OptionFields
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' Same one-way rule as rptID: any assignment turns optFields output on, and
                ' nothing in this class turns it off.
                OptionFieldsSpecified = True
                m_OptionFields = value
            End Set
        End Property
        ''' <remarks/>
        <XmlIgnoreAttribute()>
        Public OptionFieldsSpecified As Boolean = False
        Private m_OptionFields As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        ''' <remarks/>
        <XmlAttribute("bufTime")>
        Public Property BufferTime() As tServiceSettingsEnum
            Get
                Return m_BufferTime
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' Example: a new tReportSettings serializes with no bufTime; after BufferTime =
                ' Fix the flag is True and bufTime is written even though the value did not
                ' change.
                BufferTimeSpecified = True
                m_BufferTime = value
            End Set
        End Property
        ''' <remarks/>
        <XmlIgnoreAttribute()>
        Public BufferTimeSpecified As Boolean = False
        Private m_BufferTime As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        ''' <remarks/>
        <XmlAttribute("trgOps")>
        Public Property TriggerOptions() As tServiceSettingsEnum
            Get
                Return m_TriggerOptions
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' Raising TriggerOptionsSpecified here is what lets trgOps survive a round trip,
                ' since the flag itself is excluded from the XML by XmlIgnore.
                TriggerOptionsSpecified = True
                m_TriggerOptions = value
            End Set
        End Property
        ''' <remarks/>
        <XmlIgnoreAttribute()>
        Public TriggerOptionsSpecified As Boolean = False
        Private m_TriggerOptions As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        ''' <remarks/>
        <XmlAttribute("intgPd")>
        Public Property IntegrityPeriod() As tServiceSettingsEnum
            Get
                Return m_IntegrityPeriod
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' intgPd follows the same assign-to-emit rule. In tLogSettings, by contrast, the
                ' trgOps and intgPd fields have no flag and are written with Fix even if never
                ' set.
                IntegrityPeriodSpecified = True
                m_IntegrityPeriod = value
            End Set
        End Property
        ''' <remarks/>
        <XmlIgnoreAttribute()>
        Public IntegrityPeriodSpecified As Boolean = False
        ''' <summary>
        ''' Default held until the setter runs; it does not by itself cause intgPd to be written.
        ''' </summary>
        Private m_IntegrityPeriod As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tLogSettings
        Inherits tServiceSettings

        ''' <remarks/>
        <XmlAttribute("logEna")>
        Public LogEnabled As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        ''' <remarks/>
        <XmlAttribute("trgOps")>
        Public TriggerOptions As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        ''' <remarks/>
        <XmlAttribute("intgPd")>
        Public IntegrityPeriod As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tGSESettings
        Inherits tServiceSettings

        ''' <summary>
        ''' Backing fields for appID and dataLabel. Being private, they are invisible to
        ''' XmlSerializer, so only the public properties below and their flags decide what reaches
        ''' the XML.
        ''' </summary>
        Private m_ApplicationIdentifier As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        Private m_DataLabel As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        ''' <remarks/>
        <XmlAttribute("appID")>
        Public Property ApplicationIdentifier() As tServiceSettingsEnum
            Get
                Return m_ApplicationIdentifier
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' Any assignment marks appID for output. The appID in tGSEControl is a plain
                ' string field instead and is written whenever it is not Nothing.
                ApplicationIdentifierSpecified = True
                m_ApplicationIdentifier = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML while the serializer still consults it by
        ''' name to decide whether appID is written.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public ApplicationIdentifierSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("dataLabel")>
        Public Property DataLabel() As tServiceSettingsEnum
            Get
                Return m_DataLabel
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                DataLabelSpecified = True
                m_DataLabel = value
            End Set
        End Property

        ''' <remarks/>
        <XmlIgnoreAttribute()>
        Public DataLabelSpecified As Boolean = False
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tSMVSettings
        Inherits tServiceSettings

        ''' <remarks/>
        <XmlAttribute("svID")>
        Public SampledValueIdentifier As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        ''' <remarks/>
        <XmlAttribute("optFields")>
        Public OptionFields As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        ''' <remarks/>
        <XmlAttribute("smpRate")>
        Public SampleRate As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    End Class

#End Region '" Communication "

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tConfLNs
        ''' <remarks/>
        <XmlAttribute("fixPrefix")>
        Public PrefixFixed As Boolean = False

        ''' <remarks/>
        <XmlAttribute("fixLnInst")>
        Public LogicalNodeInstanceFixed As Boolean = False
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), XmlIncludeAttribute(GetType(tSMVSettings)), XmlIncludeAttribute(GetType(tGSESettings)), XmlIncludeAttribute(GetType(tLogSettings)), XmlIncludeAttribute(GetType(tReportSettings))>
    Partial Public MustInherit Class tServiceSettings
        ''' <remarks/>
        <XmlAttribute("cbName")>
        Public Property ControlBlockName() As tServiceSettingsEnum
            Get
                ' Inherited by all four settings classes named in this base's XmlInclude list, so
                ' cbName appears on report, log, GSE and SMV settings alike, under the same
                ' assign-to-emit rule.
                Return m_ControlBlockName
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' Once raised by any assignment, cbName is written for the life of the object
                ' unless ControlBlockNameSpecified is cleared by hand.
                ControlBlockNameSpecified = True
                m_ControlBlockName = value
            End Set
        End Property

        ''' <summary>
        ''' The serializer pairs this field with ControlBlockName by its name, so renaming either
        ''' one breaks the pairing and cbName would be written every time.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public ControlBlockNameSpecified As Boolean = False
        ''' <summary>
        ''' Fix is only the in-memory starting value; without an assignment or a cbName attribute on
        ''' read, nothing about it is written.
        ''' </summary>
        Private m_ControlBlockName As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        ''' <remarks/>
        <XmlAttribute("datSet")>
        Public Property DataSet() As tServiceSettingsEnum
            Get
                Return m_DataSet
            End Get
            Set(ByVal value As tServiceSettingsEnum)
                ' datSet shares this rule. Because tServiceSettings is MustInherit, the serializer
                ' can only create one of the derived classes listed in its XmlInclude attributes
                ' when it reads these settings.
                DataSetSpecified = True
                m_DataSet = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public DataSetSpecified As Boolean = False
        Private m_DataSet As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    End Class

#Region " Communication "

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tAccessPoint
        Inherits tNaming

        ''' <remarks/>
        <XmlElementAttribute("LN", GetType(tLN)), XmlElementAttribute("Server", GetType(tServer))>
        Public Items() As tUnNaming

        ''' <remarks/>
        <XmlAttribute("router")>
        Public Property Router() As Boolean
            Get
                ' The Items array above is written element by element, named LN or Server
                ' according to each item's runtime type; an item of any other tUnNaming subtype
                ' has no element name mapped and makes serialization fail.
                Return m_Router
            End Get
            Set(ByVal value As Boolean)
                ' Assigning False still raises RouterSpecified, so router="false" is then written
                ' explicitly instead of the attribute being left out.
                RouterSpecified = True
                m_Router = value
            End Set
        End Property

        ''' <summary>
        ''' Starts False, so a new access point serializes without a router attribute even though
        ''' the getter reports False.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public RouterSpecified As Boolean = False
        Private m_Router As Boolean = False
        ''' <remarks/>
        <XmlAttribute("clock")>
        Public Property clock() As Boolean
            Get
                Return m_clock
            End Get
            Set(ByVal value As Boolean)
                ' The clock attribute works like router: assignment of either value turns it on,
                ' and the default False is not written until then.
                clockSpecified = True
                m_clock = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public clockSpecified As Boolean = False
        Private m_clock As Boolean = False
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), XmlRootAttribute("LN", [Namespace]:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)>
    Partial Public Class tLN
        Inherits tAnyLN
        ''' <remarks/>
        <XmlAttribute("lnClass")>
        Public [Class] As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("inst")>
        Public Instance As UInt32

        ''' <remarks/>
        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public Prefix As String = String.Empty
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tServer
        Inherits tUnNaming

        ''' <remarks/>
        <XmlElementAttribute("Authentication")>
        Public Authentication As tServerAuthentication

        ''' <remarks/>
        <XmlElementAttribute("LDevice")>
        Public LogicalDevices() As tLDevice

        ''' <remarks/>
        <XmlElementAttribute("Association")>
        Public Associations() As tAssociation

        ''' <remarks/>
        <XmlAttribute("timeout")>
        Public Property Timeout() As UInt32
            Get
                ' Returns 30 until assigned or read from a timeout attribute. A file without the
                ' attribute leaves both the 30 and a False flag, so the value is not written back
                ' out.
                Return m_Timeout
            End Get
            Set(ByVal value As UInt32)
                ' Example: on a new tServer, Timeout reads 30 and no timeout attribute is written;
                ' after Timeout = 30 the flag is True and timeout="30" is written.
                TimeoutSpecified = True
                m_Timeout = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public TimeoutSpecified As Boolean = False
        ''' <summary>
        ''' Initial value returned before any assignment; it is not serialized unless
        ''' TimeoutSpecified becomes True.
        ''' </summary>
        Private m_Timeout As UInt32 = 30
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute(AnonymousType:=True)>
    Partial Public Class tServerAuthentication
        ''' <remarks/>
        <XmlAttribute("none")>
        Public Property None() As Boolean
            Get
                ' Unlike the other flags in this class, None starts True. An Authentication
                ' element built here and left untouched still carries none of its five attributes,
                ' because every flag starts False.
                Return m_None
            End Get
            Set(ByVal value As Boolean)
                ' Setting None to False to turn on another method also writes none="false", since
                ' the flag is raised whatever the value.
                NoneSpecified = True
                m_None = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public NoneSpecified As Boolean = False
        ''' <summary>
        ''' True here, while the other four start False; the getter therefore reports no
        ''' authentication by default even though nothing is written.
        ''' </summary>
        Private m_None As Boolean = True

        ''' <remarks/>
        <XmlAttribute("password")>
        Public Property Password() As Boolean
            Get
                Return m_Password
            End Get
            Set(ByVal value As Boolean)
                ' The five methods are independent flags; no code in this class keeps them
                ' mutually exclusive, so None and Password can both be True.
                PasswordSpecified = True
                m_Password = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public PasswordSpecified As Boolean = False
        Private m_Password As Boolean = False

        ''' <remarks/>
        <XmlAttribute("weak")>
        Public Property Weak() As Boolean
            Get
                Return m_Weak
            End Get
            Set(ByVal value As Boolean)
                ' The weak attribute is written only after assignment; reading a file that lacks
                ' it leaves both value and flag at False.
                WeakSpecified = True
                m_Weak = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public WeakSpecified As Boolean = False
        Private m_Weak As Boolean = False

        ''' <remarks/>
        <XmlAttribute("strong")>
        Public Property Strong() As Boolean
            Get
                Return m_Strong
            End Get
            Set(ByVal value As Boolean)
                StrongSpecified = True
                m_Strong = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public StrongSpecified As Boolean = False
        Private m_Strong As Boolean = False

        ''' <remarks/>
        <XmlAttribute("certificate")>
        Public Property Certificate() As Boolean
            Get
                Return m_Certificate
            End Get
            Set(ByVal value As Boolean)
                ' The certificate attribute follows the same rule; the class is an anonymous type,
                ' so it serializes only as the Authentication element nested in tServer.
                CertificateSpecified = True
                m_Certificate = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public CertificateSpecified As Boolean = False
        Private m_Certificate As Boolean = False
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tAssociation
        ''' <remarks/>
        <XmlAttribute("kind")>
        Public Kind As tAssociationKindEnum

        ''' <remarks/>
        <XmlAttribute("iedName", DataType:="normalizedString")>
        Public IEDName As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("ldInst", DataType:="normalizedString")>
        Public LogicalDeviceInstance As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("associationID", DataType:="normalizedString")>
        Public AssociationIdentifier As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public LogicalNodePrefix As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("lnClass")>
        Public LogicalNodeClass As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("lnInst", DataType:="normalizedString")>
        Public LogicalNodeInstance As String = String.Empty
    End Class

#End Region '" Communication "

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tExtRef
        ''' <remarks/>
        <XmlAttribute("iedName", DataType:="normalizedString")>
        Public Property IEDName() As String
            Get
                ' These first five properties have no Specified flag, so each attribute is written
                ' whenever its value is not Nothing, including as an empty attribute when it holds
                ' String.Empty.
                Return m_IEDName
            End Get
            Set(ByVal value As String)
                ' Stores the value with no check; normalizedString only affects how the serializer
                ' treats the text, not what may be assigned here.
                m_IEDName = value
            End Set
        End Property

        ''' <summary>
        ''' Starting at String.Empty rather than Nothing means iedName is written on a new tExtRef
        ''' even before anything is assigned.
        ''' </summary>
        Private m_IEDName As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("ldInst", DataType:="normalizedString")>
        Public Property LogicalDeviceInstance() As String
            Get
                Return m_LogicalDeviceInstance
            End Get
            Set(ByVal value As String)
                m_LogicalDeviceInstance = value
            End Set
        End Property

        Private m_LogicalDeviceInstance As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public Property LogicalNodePrefix() As String
            Get
                Return m_LogicalNodePrefix
            End Get
            Set(ByVal value As String)
                m_LogicalNodePrefix = value
            End Set
        End Property

        Private m_LogicalNodePrefix As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("lnClass")>
        Public Property LogicalNodeClass() As String
            Get
                Return m_LogicalNodeClass
            End Get
            Set(ByVal value As String)
                m_LogicalNodeClass = value
            End Set
        End Property

        Private m_LogicalNodeClass As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("lnInst", DataType:="normalizedString")>
        Public Property LogicalNodeInstance() As String
            Get
                Return m_LogicalNodeInstance
            End Get
            Set(ByVal value As String)
                m_LogicalNodeInstance = value
            End Set
        End Property

        Private m_LogicalNodeInstance As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("doName", DataType:="normalizedString")>
        Public Property DataObjectName() As String
            Get
                Return m_DataObjectName
            End Get
            Set(ByVal value As String)
                m_DataObjectName = value
            End Set
        End Property

        Private m_DataObjectName As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("daName", DataType:="normalizedString")>
        Public Property DataAttributeName() As String
            Get
                Return m_DataAttributeName
            End Get
            Set(ByVal value As String)
                ' Unlike the enum settings, the flag is recomputed on every assignment: a
                ' non-empty name sets it True, while an empty string or Nothing clears it (Visual
                ' Basic compares Nothing equal to an empty string), so daName is omitted.
                DataAttributeNameSpecified = (value <> "")
                m_DataAttributeName = value
            End Set
        End Property

        ''' <summary>
        ''' Starts False to match the empty initial value, so a new tExtRef carries no daName until
        ''' a non-empty one is assigned.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public DataAttributeNameSpecified As Boolean = False
        Private m_DataAttributeName As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("intAddr", DataType:="normalizedString")>
        Public Property InternalAddress() As String
            Get
                Return m_InternalAddress
            End Get
            Set(ByVal value As String)
                ' intAddr follows the same rule: assigning "" after a real address removes the
                ' attribute on the next write while the empty value stays in the field.
                InternalAddressSpecified = (value <> "")
                m_InternalAddress = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public InternalAddressSpecified As Boolean = False
        Private m_InternalAddress As String = String.Empty
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tFCDA
        ''' <remarks/>
        <XmlAttribute("ldInst", DataType:="normalizedString")>
        Public Property LogicalDeviceInstance() As String
            Get
                ' Reads the private m_LD field; the public flag below, not the value, decides
                ' whether ldInst appears.
                Return m_LD
            End Get
            Set(ByVal value As String)
                ' Example: LogicalDeviceInstance = "LD1" sets the flag and ldInst="LD1" is
                ' written; a later assignment of "" clears it, so the attribute is omitted.
                LogicalDeviceInstanceSpecified = (value <> "")
                m_LD = value
            End Set
        End Property

        ''' <summary>
        ''' Empty by default, consistent with the False flag, so a new tFCDA writes none of its six
        ''' name attributes.
        ''' </summary>
        Private m_LD As String = String.Empty

        ''' <summary>
        ''' The flag can also be set directly; setting it True while the value is empty writes an
        ''' empty ldInst attribute.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public LogicalDeviceInstanceSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public Property LogicalNodePrefix() As String
            Get
                Return m_Prefix
            End Get
            Set(ByVal value As String)
                ' prefix is written only while it holds a non-empty string; every assignment
                ' recomputes the flag from the new value.
                LogicalNodePrefixSpecified = (value <> "")
                m_Prefix = value
            End Set
        End Property

        Private m_Prefix As String = String.Empty

        <XmlIgnoreAttribute()>
        Public LogicalNodePrefixSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("lnClass")>
        Public Property LogicalNodeClass() As String
            Get
                Return m_Class
            End Get
            Set(ByVal value As String)
                ' The same empty-clears rule applies to lnClass, so an FCDA that names only a
                ' logical device and data object can omit the node attributes.
                LogicalNodeClassSpecified = (value <> "")
                m_Class = value
            End Set
        End Property

        Private m_Class As String = String.Empty

        <XmlIgnoreAttribute()>
        Public LogicalNodeClassSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("lnInst", DataType:="normalizedString")>
        Public Property LogicalNodeInstance() As String
            Get
                Return m_Inst
            End Get
            Set(ByVal value As String)
                ' lnInst is a normalizedString here, unlike the UInt32 inst in tLN; the flag is
                ' recomputed on each assignment.
                LogicalNodeInstanceSpecified = (value <> "")
                m_Inst = value
            End Set
        End Property

        Private m_Inst As String = String.Empty

        <XmlIgnoreAttribute()>
        Public LogicalNodeInstanceSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("doName", DataType:="normalizedString")>
        Public Property DataObjectName() As String
            Get
                Return m_do
            End Get
            Set(ByVal value As String)
                ' doName is omitted when empty; a caller that needs it written must assign a
                ' non-empty name.
                DataObjectNameSpecified = (value <> "")
                m_do = value
            End Set
        End Property

        Private m_do As String = String.Empty

        <XmlIgnoreAttribute()>
        Public DataObjectNameSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("daName", DataType:="normalizedString")>
        Public Property DataAttributeName() As String
            Get
                Return m_da
            End Get
            Set(ByVal value As String)
                ' daName is recomputed on each assignment and is omitted while empty, so an FCDA
                ' that names only a data object carries no daName.
                DataAttributeNameSpecified = (value <> "")
                m_da = value
            End Set
        End Property

        Private m_da As String = String.Empty


        <XmlIgnoreAttribute()>
        Public DataAttributeNameSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("fc")>
        Public Property FunctionalConstraint() As tFCEnum
            Get
                ' fc has no Specified flag and is a value type, so it is written on every
                ' serialization.
                Return m_FunctionalConstraint
            End Get
            Set(ByVal value As tFCEnum)
                ' Plain store with no flag to update, unlike every other property in tFCDA.
                m_FunctionalConstraint = Value
            End Set
        End Property
        ''' <summary>
        ''' Left at its default value until assigned, and that value is still written as fc, since
        ''' nothing suppresses it.
        ''' </summary>
        Private m_FunctionalConstraint As tFCEnum
    End Class

#Region " Communication "

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tSettingControl
        Inherits tUnNaming

        ''' <remarks/>
        <XmlAttribute("numOfSGs")>
        Public NumberOfSettingGroups As UInt32

        ''' <remarks/>
        <XmlAttribute("actSG")>
        Public ActiveSettingGroup As UInt32 = 1
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tInputs
        Inherits tUnNaming

        ''' <remarks/>
        <XmlElementAttribute("ExtRef")>
        Public ExtRefs() As tExtRef
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tSampledValueControl
        Inherits tControlWithIEDName

        ''' <remarks/>
        <XmlElementAttribute("SmvOpts")>
        Public SampledValueOptions As tSampledValueControlSmvOpts

        ''' <remarks/>
        <XmlAttribute("smvID", DataType:="normalizedString")>
        Public SampledValueIdentifier As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("multicast")>
        Public IsMultiCast As Boolean = True

        ''' <remarks/>
        <XmlAttribute("smpRate")>
        Public SampleRate As UInt32

        ''' <remarks/>
        <XmlAttribute("nofASDU")>
        Public NumberOfASDUs As UInt32
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute(AnonymousType:=True)>
    Partial Public Class tSampledValueControlSmvOpts
        ''' <remarks/>
        <XmlAttribute("refreshTime")>
        Public RefreshTime As Boolean = False

        ''' <remarks/>
        <XmlAttribute("sampleSynchronized")>
        Public SampleSynchronized As Boolean = False

        ''' <remarks/>
        <XmlAttribute("sampleRate")>
        Public SampleRate As Boolean = False

        ''' <remarks/>
        <XmlAttribute("security")>
        Public Security As Boolean = False

        ''' <remarks/>
        <XmlAttribute("dataRef")>
        Public DataReference As Boolean = False
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tGSEControl
        Inherits tControlWithIEDName

        ''' <remarks/>
        <XmlAttribute("type")>
        Public Property Type() As tGSEControlTypeEnum
            Get
                ' The type attribute is written only after assignment, while the appID string
                ' field below is written whenever it is not Nothing.
                Return m_Type
            End Get
            Set(ByVal value As tGSEControlTypeEnum)
                ' Assigning GOOSE, the value already held, still marks the type attribute for
                ' output.
                TypeSpecified = True
                m_Type = value
            End Set
        End Property

        ''' <summary>
        ''' Initial value returned by the getter; the type attribute is left out until the setter
        ''' runs.
        ''' </summary>
        Private m_Type As tGSEControlTypeEnum = tGSEControlTypeEnum.GOOSE

        ''' <remarks/>
        <XmlIgnoreAttribute()>
        Public TypeSpecified As Boolean = False

        ''' <remarks/>
        <XmlAttribute("appID", DataType:="normalizedString")>
        Public ApplicationIdentifier As String = String.Empty
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tLogControl
        Inherits tControlWithTriggerOpt

        ''' <remarks/>
        <XmlAttribute("logName", DataType:="normalizedString")>
        Public LogName As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("logEna")>
        Public IsLogEnabled As Boolean = True

        ''' <remarks/>
        <XmlAttribute("reasonCode")>
        Public ReasonCode As Boolean = True
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tReportControl
        Inherits tControlWithTriggerOpt

        ''' <remarks/>
        <XmlElementAttribute("OptFields")>
        Public OptionFields As tReportControlOptFields

        ''' <remarks/>
        <XmlElementAttribute("RptEnabled")>
        Public ReportEnabled As tRptEnabled

        ''' <remarks/>
        <XmlAttribute("rptID", DataType:="normalizedString")>
        Public ReportIdentifier As String = String.Empty

        ''' <remarks/>
        <XmlAttribute("confRev")>
        Public ConfigurationRevision As UInt32

        ''' <remarks/>
        <XmlAttribute("buffered")>
        Public Property IsBuffered() As Boolean
            Get
                ' The rptID and confRev fields above have no flag and are always written, confRev
                ' as 0 if unset, whereas buffered appears only after this property is assigned.
                Return m_IsBuffered
            End Get
            Set(ByVal value As Boolean)
                ' Setting IsBuffered = False still writes buffered="false", because the flag is
                ' raised unconditionally.
                IsBufferedSpecified = True
                m_IsBuffered = value
            End Set
        End Property

        ''' <summary>
        ''' Fully qualified attribute name, equivalent to the XmlIgnore used elsewhere through the
        ''' file's Imports line.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public IsBufferedSpecified As Boolean = False
        Private m_IsBuffered As Boolean = False

        ''' <remarks/>
        <XmlAttribute("bufTime")>
        Public Property BufferTime() As UInt32
            Get
                ' bufTime is written only once assigned or read from a file; until then the
                ' getter's 0 stays in memory.
                Return m_BufferTime
            End Get
            Set(ByVal value As UInt32)
                BufferTimeSpecified = True
                m_BufferTime = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public BufferTimeSpecified As Boolean = False
        ''' <summary>
        ''' Zero here is only the initial in-memory value; whether bufTime is written depends on
        ''' BufferTimeSpecified.
        ''' </summary>
        Private m_BufferTime As UInt32 = 0
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute(AnonymousType:=True)>
    Partial Public Class tReportControlOptFields
        ''' <remarks/>
        <XmlAttribute("seqNum")>
        Public Property SequenceNumber() As Boolean
            Get
                ' An OptFields element created without touching its properties serializes with no
                ' attributes at all, because each of its eight flags starts False.
                Return m_SequenceNumber
            End Get
            Set(ByVal value As Boolean)
                ' Assigning either True or False puts seqNum in the output.
                SequenceNumberSpecified = True
                m_SequenceNumber = value
            End Set
        End Property

        ''' <summary>
        ''' Cleared only by direct assignment; the setter can raise it but never lowers it.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public SequenceNumberSpecified As Boolean = False
        Private m_SequenceNumber As Boolean = False

        ''' <remarks/>
        <XmlAttribute("timeStamp")>
        Public Property TimeStamp() As Boolean
            Get
                Return m_TimeStamp
            End Get
            Set(ByVal value As Boolean)
                TimeStampSpecified = True
                m_TimeStamp = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public TimeStampSpecified As Boolean = False
        Private m_TimeStamp As Boolean = False

        ''' <remarks/>
        <XmlAttribute("dataSet")>
        Public Property DataSet() As Boolean
            Get
                ' dataSet here is a Boolean option flag, distinct from the datSet capability in
                ' tServiceSettings, and is emitted only after assignment.
                Return m_DataSet
            End Get
            Set(ByVal value As Boolean)
                DataSetSpecified = True
                m_DataSet = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public DataSetSpecified As Boolean = False
        Private m_DataSet As Boolean = False

        ''' <remarks/>
        <XmlAttribute("reasonCode")>
        Public Property ReasonCode() As Boolean
            Get
                Return m_ReasonCode
            End Get
            Set(ByVal value As Boolean)
                ReasonCodeSpecified = True
                m_ReasonCode = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReasonCodeSpecified As Boolean = False
        Private m_ReasonCode As Boolean = False

        ''' <remarks/>
        <XmlAttribute("dataRef")>
        Public Property DataReference() As Boolean
            Get
                Return m_DataReference
            End Get
            Set(ByVal value As Boolean)
                DataReferenceSpecified = True
                m_DataReference = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public DataReferenceSpecified As Boolean = False
        Private m_DataReference As Boolean = False

        ''' <remarks/>
        <XmlAttribute("entryID")>
        Public Property EntryIdentifier() As Boolean
            Get
                ' entryID follows the same assign-to-emit rule as the other OptFields properties.
                Return m_EntryIdentifier
            End Get
            Set(ByVal value As Boolean)
                EntryIdentifierSpecified = True
                m_EntryIdentifier = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public EntryIdentifierSpecified As Boolean = False
        Private m_EntryIdentifier As Boolean = False

        ''' <remarks/>
        <XmlAttribute("configRef")>
        Public Property ConfigurationReference() As Boolean
            Get
                Return m_ConfigurationReference
            End Get
            Set(ByVal value As Boolean)
                ConfigurationReferenceSpecified = True
                m_ConfigurationReference = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ConfigurationReferenceSpecified As Boolean = False
        Private m_ConfigurationReference As Boolean = False

        ''' <remarks/>
        <XmlAttribute("segmentation")>
        Public Property Segmentation() As Boolean
            Get
                ' The segmentation attribute is written once assigned; reading a file without it
                ' leaves it False and unwritten.
                Return m_Segmentation
            End Get
            Set(ByVal value As Boolean)
                SegmentationSpecified = True
                m_Segmentation = value
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public SegmentationSpecified As Boolean = False
        ''' <summary>
        ''' Default for the last option; like the others it has no effect on output until the setter
        ''' raises its flag.
        ''' </summary>
        Private m_Segmentation As Boolean = False
    End Class

#End Region '" Communication "

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Partial Public Class tLDevice
        Inherits tUnNaming

        ''' <remarks/>
        <XmlElementAttribute("LN0")>
        Public LN0 As LN0

        ''' <remarks/>
        <XmlElementAttribute("LN")>
        Public LNs() As tLN

        ''' <remarks/>
        <XmlElementAttribute("AccessControl")>
        Public AccessControl As tAccessControl

        ''' <remarks/>
        <XmlAttribute("inst", DataType:="normalizedString")>
        Public Instance As String = String.Empty
    End Class

    ''' <remarks/>
    <SerializableAttribute(), XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"), XmlIncludeAttribute(GetType(tConnectivityNode)), XmlIncludeAttribute(GetType(tPowerSystemResource)), XmlIncludeAttribute(GetType(tSubFunction)), XmlIncludeAttribute(GetType(tFunction)), XmlIncludeAttribute(GetType(tTapChanger)), XmlIncludeAttribute(GetType(tSubEquipment)), XmlIncludeAttribute(GetType(tEquipment)), XmlIncludeAttribute(GetType(tGeneralEquipment)), XmlIncludeAttribute(GetType(tPowerTransformer)), XmlIncludeAttribute(GetType(tAbstractConductingEquipment)), XmlIncludeAttribute(GetType(tTransformerWinding)), XmlIncludeAttribute(GetType(tConductingEquipment)), XmlIncludeAttribute(GetType(tEquipmentContainer)), XmlIncludeAttribute(GetType(tBay)), XmlIncludeAttribute(GetType(tVoltageLevel)), XmlIncludeAttribute(GetType(tSubstation))>
    Partial Public MustInherit Class tLNodeContainer
        Inherits tNaming

        ''' <remarks/>
        <XmlElementAttribute("LNode")>
        Public LNodes() As tLNode
    End Class

End Namespace
#End If
