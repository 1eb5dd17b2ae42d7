' Defines an XML-serializable object model for part of an IEC 61850 SCL document. It covers server
' authentication flags, associations, external references, FCDA entries, the setting, sampled
' value, GSE, log and report control blocks, logical devices and nodes, data type templates, and
' DOI/SDI/DAI instance data. Each class maps its members to attributes or child elements through
' System.Xml.Serialization attributes, so an XmlSerializer can turn a populated object graph into
' SCL XML and read it back. Optional attributes follow the serializer's Specified convention: a
' public XmlIgnore Boolean named after the member decides whether that attribute is written, and
' the property setters keep it in step. Value-type setters raise the flag on any assignment, while
' string setters raise it only for non-empty text, so an empty or Nothing string drops its
' attribute.
Imports System.Xml
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_7

#Region "ServerAuthentication"

    ''' <summary>
    ''' Holds five authentication flags written as Boolean attributes, each omitted until its
    ''' property is assigned. AnonymousType:=True makes the serializer treat the class as an inline
    ''' type of whatever element contains it rather than as a named schema type.
    ''' </summary>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    Public Class tServerAuthentication

        ''' <summary>
        ''' Defaults to True, yet NoneSpecified starts False, so nothing is written for it. A new
        ''' instance therefore serializes with no attributes until a property is assigned. Assigning
        ''' None = True explicitly yields none="true".
        ''' </summary>
        Private m_None As Boolean = True

        <XmlAttribute("none")>
        Public Property None() As Boolean
            Get
                Return m_None
            End Get
            Set(ByVal Value As Boolean)
                ' Any assignment, even of the current value, marks the attribute for output.
                ' Reading goes through this setter as well, so an attribute present in parsed XML
                ' is written back on the next serialization.
                NoneSpecified = True
                m_None = Value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer reads this flag to decide whether to emit none, and XmlIgnore keeps the
        ''' flag itself out of the XML. Setting it True directly writes the current value of None.
        ''' Setting it False after an assignment suppresses the attribute again.
        ''' </summary>
        <XmlIgnore()>
        Public NoneSpecified As Boolean = False

        Private m_Password As Boolean = False

        <XmlAttribute("password")>
        Public Property Password() As Boolean
            Get
                Return m_Password
            End Get
            Set(ByVal Value As Boolean)
                PasswordSpecified = True
                m_Password = Value
            End Set
        End Property

        <XmlIgnore()>
        Public PasswordSpecified As Boolean = False

        Private m_Weak As Boolean = False

        <XmlAttribute("weak")>
        Public Property Weak() As Boolean
            Get
                Return m_Weak
            End Get
            Set(ByVal Value As Boolean)
                WeakSpecified = True
                m_Weak = Value
            End Set
        End Property

        <XmlIgnore()>
        Public WeakSpecified As Boolean = False

        Private m_Strong As Boolean = False

        <XmlAttribute("strong")>
        Public Property Strong() As Boolean
            Get
                Return m_Strong
            End Get
            Set(ByVal Value As Boolean)
                StrongSpecified = True
                m_Strong = Value
            End Set
        End Property

        <XmlIgnore()>
        Public StrongSpecified As Boolean = False

        Private m_Certificate As Boolean = False

        <XmlAttribute("certificate")>
        Public Property Certificate() As Boolean
            Get
                Return m_Certificate
            End Get
            Set(ByVal Value As Boolean)
                CertificateSpecified = True
                m_Certificate = Value
            End Set
        End Property

        <XmlIgnore()>
        Public CertificateSpecified As Boolean = False
    End Class
#End Region

#Region "Association"

    ''' <summary>
    ''' Describes an association to a logical node, with every member a plain public field and no
    ''' Specified flags. Each string attribute starts as String.Empty and is written, as an empty
    ''' attribute, unless code sets it to Nothing. Kind is an enum value type and is written on each
    ''' serialization.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tAssociation

        ''' <summary>
        ''' Has no initializer, so an unassigned association is written with the default value of
        ''' tAssociationKindEnum.
        ''' </summary>
        <XmlAttribute("kind")>
        Public Kind As tAssociationKindEnum

        <XmlAttribute("iedName", DataType:="normalizedString")>
        Public IEDName As String = String.Empty

        <XmlAttribute("ldInst", DataType:="normalizedString")>
        Public LogicalDeviceInstance As String = String.Empty

        <XmlAttribute("associationID", DataType:="normalizedString")>
        Public AssociationIdentifier As String = String.Empty

        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public LogicalNodePrefix As String = String.Empty

        <XmlAttribute("lnClass")>
        Public LogicalNodeClass As String = String.Empty

        <XmlAttribute("lnInst", DataType:="normalizedString")>
        Public LogicalNodeInstance As String = String.Empty

    End Class
#End Region

#Region "ExtRef"
    ''' <summary>
    ''' Describes an external input reference. The attributes from iedName to doName have plain
    ''' setters and are written whenever they are not Nothing, empty strings included. Only daName
    ''' and intAddr are optional, each controlled by its Specified flag.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tExtRef

        ''' <summary>
        ''' Without a flag, the String.Empty default produces iedName="" in the output until a value
        ''' is assigned.
        ''' </summary>
        Private m_IEDName As String = String.Empty

        <XmlAttribute("iedName", DataType:="normalizedString")>
        Public Property IEDName() As String
            Get
                Return m_IEDName
            End Get
            Set(ByVal Value As String)

                m_IEDName = Value
            End Set
        End Property

        Private m_LogicalDeviceInstance As String = String.Empty

        <XmlAttribute("ldInst", DataType:="normalizedString")>
        Public Property LogicalDeviceInstance() As String
            Get
                Return m_LogicalDeviceInstance
            End Get
            Set(ByVal Value As String)

                m_LogicalDeviceInstance = Value
            End Set
        End Property

        Private m_LogicalNodePrefix As String = String.Empty

        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public Property LogicalNodePrefix() As String
            Get
                Return m_LogicalNodePrefix
            End Get
            Set(ByVal Value As String)

                m_LogicalNodePrefix = Value
            End Set
        End Property

        Private m_LogicalNodeClass As String = String.Empty

        <XmlAttribute("lnClass")>
        Public Property LogicalNodeClass() As String
            Get
                Return m_LogicalNodeClass
            End Get
            Set(ByVal Value As String)

                m_LogicalNodeClass = Value
            End Set
        End Property

        Private m_LogicalNodeInstance As String = String.Empty

        <XmlAttribute("lnInst", DataType:="normalizedString")>
        Public Property LogicalNodeInstance() As String
            Get
                Return m_LogicalNodeInstance
            End Get
            Set(ByVal Value As String)

                m_LogicalNodeInstance = Value
            End Set
        End Property

        Private m_DataObjectName As String = String.Empty

        <XmlAttribute("doName", DataType:="normalizedString")>
        Public Property DataObjectName() As String
            Get
                Return m_DataObjectName
            End Get
            Set(ByVal Value As String)

                m_DataObjectName = Value
            End Set
        End Property

        Private m_DataAttributeName As String = String.Empty

        <XmlAttribute("daName", DataType:="normalizedString")>
        Public Property DataAttributeName() As String
            Get
                Return m_DataAttributeName
            End Get
            Set(ByVal Value As String)
                ' Empty or Nothing clears the flag, so daName disappears from the output. For
                ' example, parsing daName="" calls this setter with an empty string, the flag
                ' stays False, and writing the object back omits the attribute entirely.
                DataAttributeNameSpecified = Not (String.IsNullOrEmpty(Value))

                m_DataAttributeName = Value
            End Set
        End Property

        <XmlIgnore()>
        Public DataAttributeNameSpecified As Boolean = False

        Private m_InternalAddress As String = String.Empty

        <XmlAttribute("intAddr", DataType:="normalizedString")>
        Public Property InternalAddress() As String
            Get
                Return m_InternalAddress
            End Get
            Set(ByVal Value As String)
                ' Same rule as daName: the internal address is emitted only when it has text.
                ' Assigning Nothing or an empty string later withdraws a previously set value.
                InternalAddressSpecified = Not (String.IsNullOrEmpty(Value))

                m_InternalAddress = Value
            End Set
        End Property

        <XmlIgnore()>
        Public InternalAddressSpecified As Boolean = False
    End Class
#End Region

#Region "FCDA"

    ''' <summary>
    ''' Identifies one data item by logical device, logical node, data object, data attribute and
    ''' functional constraint. Every string attribute is optional and emitted only after it receives
    ''' non-empty text. fc has no Specified flag and is written on every serialization.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tFCDA
        Private m_LD As String = String.Empty
        Private m_Prefix As String = String.Empty
        Private m_Class As String = String.Empty
        Private m_Inst As String = String.Empty
        Private m_do As String = String.Empty
        Private m_da As String = String.Empty
        ''' <summary>
        ''' Not initialized, so until it is assigned, fc is written with the default value of
        ''' tFCEnum.
        ''' </summary>
        Private m_FunctionalConstraint As tFCEnum

        <XmlAttribute("ldInst", DataType:="normalizedString")>
        Public Property LogicalDeviceInstance() As String
            Get
                Return m_LD
            End Get
            Set(ByVal value As String)
                ' Defaults are String.Empty and the flags start False, so a freshly created FCDA
                ' writes only fc. For example, setting LogicalNodeClass to "A" and DataObjectName
                ' to "B" yields lnClass="A", doName="B" and fc, with no ldInst, prefix, lnInst or
                ' daName.
                LogicalDeviceInstanceSpecified = Not (String.IsNullOrEmpty(value))
                m_LD = value
            End Set
        End Property

        <XmlIgnore()>
        Public LogicalDeviceInstanceSpecified As Boolean = False

        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public Property LogicalNodePrefix() As String
            Get
                Return m_Prefix
            End Get
            Set(ByVal value As String)
                LogicalNodePrefixSpecified = Not (String.IsNullOrEmpty(value))
                m_Prefix = value
            End Set
        End Property

        <XmlIgnore()>
        Public LogicalNodePrefixSpecified As Boolean = False

        <XmlAttribute("lnClass")>
        Public Property LogicalNodeClass() As String
            Get
                Return m_Class
            End Get
            Set(ByVal value As String)
                LogicalNodeClassSpecified = Not (String.IsNullOrEmpty(value))
                m_Class = value
            End Set
        End Property

        <XmlIgnore()>
        Public LogicalNodeClassSpecified As Boolean = False

        <XmlAttribute("lnInst", DataType:="normalizedString")>
        Public Property LogicalNodeInstance() As String
            Get
                Return m_Inst
            End Get
            Set(ByVal value As String)
                LogicalNodeInstanceSpecified = Not (String.IsNullOrEmpty(value))
                m_Inst = value
            End Set
        End Property

        <XmlIgnore()>
        Public LogicalNodeInstanceSpecified As Boolean = False

        <XmlAttribute("doName", DataType:="normalizedString")>
        Public Property DataObjectName() As String
            Get
                Return m_do
            End Get
            Set(ByVal value As String)
                DataObjectNameSpecified = Not (String.IsNullOrEmpty(value))
                m_do = value
            End Set
        End Property

        <XmlIgnore()>
        Public DataObjectNameSpecified As Boolean = False

        <XmlAttribute("daName", DataType:="normalizedString")>
        Public Property DataAttributeName() As String
            Get
                Return m_da
            End Get
            Set(ByVal value As String)
                DataAttributeNameSpecified = Not (String.IsNullOrEmpty(value))
                m_da = value
            End Set
        End Property

        <XmlIgnore()>
        Public DataAttributeNameSpecified As Boolean = False

        <XmlAttribute("fc")>
        Public Property FunctionalConstraint() As tFCEnum
            Get
                Return m_FunctionalConstraint
            End Get
            Set(ByVal value As tFCEnum)
                m_FunctionalConstraint = value
            End Set
        End Property
    End Class
#End Region

#Region "SettingControl"

    ''' <summary>
    ''' Both counts are UInt32 fields without Specified flags, so numOfSGs and actSG are written
    ''' every time. numOfSGs is 0 unless assigned, while actSG starts at 1.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tSettingControl
        Inherits tUnNaming

        <XmlAttribute("numOfSGs")>
        Public NumberOfSettingGroups As UInt32

        <XmlAttribute("actSG")>
        Public ActiveSettingGroup As UInt32 = 1
    End Class
#End Region

#Region "Inputs"

    ''' <summary>
    ''' XmlElement on the array writes one ExtRef child per entry directly under this element, with
    ''' no wrapper. A Nothing array writes no ExtRef elements.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tInputs
        Inherits tUnNaming

        <XmlElement("ExtRef")>
        Public ExtRefs() As tExtRef

    End Class
#End Region

#Region "SampledValueControl"
    ''' <summary>
    ''' smvID, multicast, smpRate and nofASDU have no Specified flags and are written each time.
    ''' Left unassigned, smpRate and nofASDU come out as 0, multicast as true and smvID as empty.
    ''' SmvOpts is a child element, omitted while the field is Nothing.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tSampledValueControl
        Inherits tControlWithIEDName

        <XmlElement("SmvOpts")>
        Public SampledValueOptions As tSampledValueControlSmvOpts

        <XmlAttribute("smvID", DataType:="normalizedString")>
        Public SampledValueIdentifier As String = String.Empty

        <XmlAttribute("multicast")>
        Public IsMultiCast As Boolean = True

        <XmlAttribute("smpRate")>
        Public SampleRate As UInt32

        <XmlAttribute("nofASDU")>
        Public NumberOfASDUs As UInt32

    End Class

    ''' <summary>
    ''' These are plain Boolean fields, so all five option attributes are emitted on every
    ''' serialization, false for any not set. The report OptFields class differs: its flags are
    ''' omitted until assigned.
    ''' </summary>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    Public Class tSampledValueControlSmvOpts

        <XmlAttribute("refreshTime")>
        Public RefreshTime As Boolean = False

        <XmlAttribute("sampleSynchronized")>
        Public SampleSynchronized As Boolean = False

        <XmlAttribute("sampleRate")>
        Public SampleRate As Boolean = False

        <XmlAttribute("security")>
        Public Security As Boolean = False

        <XmlAttribute("dataRef")>
        Public DataReference As Boolean = False

    End Class
#End Region

#Region "GSEControl"
    ''' <summary>
    ''' m_Type starts as GOOSE, but TypeSpecified is False, so the type attribute is left out until
    ''' Type is assigned, even if it is assigned GOOSE. appID is a plain string field and is written
    ''' even when empty.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tGSEControl
        Inherits tControlWithIEDName

        Private m_Type As tGSEControlTypeEnum = tGSEControlTypeEnum.GOOSE

        <XmlAttribute("type")>
        Public Property Type() As tGSEControlTypeEnum
            Get
                Return m_Type
            End Get
            Set(ByVal Value As tGSEControlTypeEnum)
                TypeSpecified = True
                m_Type = Value
            End Set
        End Property

        <XmlIgnore()>
        Public TypeSpecified As Boolean = False

        <XmlAttribute("appID", DataType:="normalizedString")>
        Public ApplicationIdentifier As String = String.Empty

    End Class
#End Region

#Region "LogControl"

    ''' <summary>
    ''' Adds a log name and two flags to the trigger-option base. logName is written even when
    ''' empty. logEna and reasonCode default to true and are emitted each time.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLogControl
        Inherits tControlWithTriggerOpt

        <XmlAttribute("logName", DataType:="normalizedString")>
        Public LogName As String = String.Empty

        <XmlAttribute("logEna")>
        Public IsLogEnabled As Boolean = True

        <XmlAttribute("reasonCode")>
        Public ReasonCode As Boolean = True
    End Class
#End Region

#Region "ReportControl"

    ''' <summary>
    ''' rptID, buffered and bufTime are optional through Specified flags. confRev is a plain UInt32
    ''' field written each time, as 0 until assigned. OptFields and RptEnabled become child elements
    ''' only when their fields are not Nothing.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tReportControl
        Inherits tControlWithTriggerOpt

        <XmlElement("OptFields")>
        Public OptionFields As tReportControlOptFields

        <XmlElement("RptEnabled")>
        Public ReportEnabled As tRptEnabled

        <XmlAttribute("rptID", DataType:="normalizedString")>
        Public Property ReportIdentifier() As String
            Get
                Return _ReportIdentifier
            End Get
            Set(ByVal Value As String)
                ' Empty or Nothing leaves rptID out of the XML. The backing field below starts as
                ' Nothing rather than String.Empty, so reading ReportIdentifier before any
                ' assignment returns Nothing.
                RptIdSpecified = Not (String.IsNullOrEmpty(Value))
                _ReportIdentifier = Value
            End Set
        End Property
        Private _ReportIdentifier As String

        <XmlIgnore()>
        Public RptIdSpecified As Boolean = False

        <XmlAttribute("confRev")>
        Public ConfigurationRevision As UInt32

        Private m_IsBuffered As Boolean = False

        <XmlAttribute("buffered")>
        Public Property IsBuffered() As Boolean
            Get
                Return m_IsBuffered
            End Get
            Set(ByVal Value As Boolean)
                ' buffered is written once assigned, false included, so an explicit IsBuffered =
                ' False still produces buffered="false".
                IsBufferedSpecified = True
                m_IsBuffered = Value
            End Set
        End Property

        <XmlIgnore()>
        Public IsBufferedSpecified As Boolean = False

        Private m_BufferTime As UInt32 = 0

        <XmlAttribute("bufTime")>
        Public Property BufferTime() As UInt32
            Get
                Return m_BufferTime
            End Get
            Set(ByVal Value As UInt32)
                ' bufTime works the same way: assigning 0 writes bufTime="0", while never
                ' assigning it leaves the attribute out.
                BufferTimeSpecified = True
                m_BufferTime = Value
            End Set
        End Property

        <XmlIgnore()>
        Public BufferTimeSpecified As Boolean = False
    End Class

    ''' <summary>
    ''' Each of the eight option flags follows the assign-to-emit rule. An OptFields with no flag
    ''' assigned serializes as an element with no attributes.
    ''' </summary>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    Public Class tReportControlOptFields

        Private m_SequenceNumber As Boolean = False

        <XmlAttribute("seqNum")>
        Public Property SequenceNumber() As Boolean
            Get
                Return m_SequenceNumber
            End Get
            Set(ByVal Value As Boolean)
                SequenceNumberSpecified = True
                m_SequenceNumber = Value
            End Set
        End Property

        <XmlIgnore()>
        Public SequenceNumberSpecified As Boolean = False

        Private m_TimeStamp As Boolean = False

        <XmlAttribute("timeStamp")>
        Public Property TimeStamp() As Boolean
            Get
                Return m_TimeStamp
            End Get
            Set(ByVal Value As Boolean)
                TimeStampSpecified = True
                m_TimeStamp = Value
            End Set
        End Property

        <XmlIgnore()>
        Public TimeStampSpecified As Boolean = False

        Private m_DataSet As Boolean = False

        <XmlAttribute("dataSet")>
        Public Property DataSet() As Boolean
            Get
                Return m_DataSet
            End Get
            Set(ByVal Value As Boolean)
                DataSetSpecified = True
                m_DataSet = Value
            End Set
        End Property

        <XmlIgnore()>
        Public DataSetSpecified As Boolean = False

        Private m_ReasonCode As Boolean = False

        <XmlAttribute("reasonCode")>
        Public Property ReasonCode() As Boolean
            Get
                Return m_ReasonCode
            End Get
            Set(ByVal Value As Boolean)
                ReasonCodeSpecified = True
                m_ReasonCode = Value
            End Set
        End Property

        <XmlIgnore()>
        Public ReasonCodeSpecified As Boolean = False

        Private m_DataReference As Boolean = False

        <XmlAttribute("dataRef")>
        Public Property DataReference() As Boolean
            Get
                Return m_DataReference
            End Get
            Set(ByVal Value As Boolean)
                DataReferenceSpecified = True
                m_DataReference = Value
            End Set
        End Property

        <XmlIgnore()>
        Public DataReferenceSpecified As Boolean = False

        Private m_EntryIdentifier As Boolean = False

        <XmlAttribute("entryID")>
        Public Property EntryIdentifier() As Boolean
            Get
                Return m_EntryIdentifier
            End Get
            Set(ByVal Value As Boolean)
                EntryIdentifierSpecified = True
                m_EntryIdentifier = Value
            End Set
        End Property

        <XmlIgnore()>
        Public EntryIdentifierSpecified As Boolean = False

        Private m_ConfigurationReference As Boolean = False

        <XmlAttribute("configRef")>
        Public Property ConfigurationReference() As Boolean
            Get
                Return m_ConfigurationReference
            End Get
            Set(ByVal Value As Boolean)
                ConfigurationReferenceSpecified = True
                m_ConfigurationReference = Value
            End Set
        End Property

        <XmlIgnore()>
        Public ConfigurationReferenceSpecified As Boolean = False

        Private m_Segmentation As Boolean = False

        <XmlAttribute("segmentation")>
        Public Property Segmentation() As Boolean
            Get
                Return m_Segmentation
            End Get
            Set(ByVal Value As Boolean)
                SegmentationSpecified = True
                m_Segmentation = Value
            End Set
        End Property

        <XmlIgnore()>
        Public SegmentationSpecified As Boolean = False
    End Class
#End Region

#Region "LDevice"
    ''' <summary>
    ''' Logical device with one LN0 child, any number of LN children written as repeated LN elements
    ''' without a wrapper, and an optional AccessControl child. The inst attribute is written even
    ''' when empty.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLDevice
        Inherits tUnNaming

        ''' <summary>
        ''' Typed as the LN0 class rather than tLN0. LN0 adds no members, so the element content is
        ''' exactly that of tLN0.
        ''' </summary>
        <XmlElement("LN0")>
        Public LN0 As LN0

        <XmlElement("LN")>
        Public LNs() As tLN

        <XmlElement("AccessControl")>
        Public AccessControl As tAccessControl

        <XmlAttribute("inst", DataType:="normalizedString")>
        Public Instance As String = String.Empty
    End Class
#End Region

#Region "LNode"


    ''' <summary>
    ''' Abstract base for substation structure elements that can hold LNode children. The XmlInclude
    ''' list registers the derived types with the serializer, so instances held through a reference
    ''' of this base type can be written and read back. A new subclass used that way must be added
    ''' to the list, or the serializer rejects it as an unexpected type.
    ''' </summary>
    <Serializable()>
    <XmlInclude(GetType(tConnectivityNode))>
    <XmlInclude(GetType(tPowerSystemResource))>
    <XmlInclude(GetType(tSubFunction))>
    <XmlInclude(GetType(tFunction))>
    <XmlInclude(GetType(tTapChanger))>
    <XmlInclude(GetType(tSubEquipment))>
    <XmlInclude(GetType(tEquipment))>
    <XmlInclude(GetType(tGeneralEquipment))>
    <XmlInclude(GetType(tPowerTransformer))>
    <XmlInclude(GetType(tAbstractConductingEquipment))>
    <XmlInclude(GetType(tTransformerWinding))>
    <XmlInclude(GetType(tConductingEquipment))>
    <XmlInclude(GetType(tEquipmentContainer))>
    <XmlInclude(GetType(tBay))>
    <XmlInclude(GetType(tVoltageLevel))>
    <XmlInclude(GetType(tSubstation))>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public MustInherit Class tLNodeContainer
        Inherits tNaming

        <XmlElement("LNode")>
        Public LNodes() As tLNode

    End Class

    ''' <summary>
    ''' All six attributes are plain fields written on each serialization. iedName starts as the
    ''' literal "None" rather than empty, so an unassigned reference still writes iedName="None".
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLNode
        Inherits tUnNaming

        <XmlAttribute("lnInst", DataType:="normalizedString")>
        Public Instance As String = String.Empty

        ''' <summary>
        ''' Brackets are needed because Class is a reserved word in Visual Basic; the XML attribute
        ''' name lnClass is unaffected.
        ''' </summary>
        <XmlAttribute("lnClass")>
        Public [Class] As String = String.Empty

        <XmlAttribute("iedName", DataType:="normalizedString")>
        Public IEDName As String = "None"

        <XmlAttribute("ldInst", DataType:="normalizedString")>
        Public LogicalDeviceInstance As String = String.Empty

        <XmlAttribute("prefix", DataType:="normalizedString")>
        Public Prefix As String = String.Empty

        <XmlAttribute("lnType", DataType:="normalizedString")>
        Public Type As String = String.Empty

    End Class
#End Region

#Region "LN0"

    ''' <summary>
    ''' Adds control blocks, a setting control, an SCL control and a log to the members inherited
    ''' from tAnyLN. The GSE and sampled value control arrays become repeated child elements, and
    ''' each single-object field is omitted while it is Nothing.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLN0
        Inherits tAnyLN

        <XmlElement("GSEControl")>
        Public GSEControls() As tGSEControl

        <XmlElement("SampledValueControl")>
        Public SampledValueControls() As tSampledValueControl

        <XmlElement("SettingControl")>
        Public SettingControl As tSettingControl

        <XmlElement("SCLControl")>
        Public SCLControl As tSCLControl

        <XmlElement("Log")>
        Public Log As tLog

        <XmlAttribute("inst", DataType:="normalizedString")>
        Public Instance As String = String.Empty

        ''' <summary>
        ''' Defaults to "LLN0", so code building an LN0 need not set lnClass. It is written even if
        ''' cleared to an empty string.
        ''' </summary>
        <XmlAttribute("lnClass")>
        Public [Class] As String = "LLN0"
    End Class

    ''' <summary>
    ''' Empty subclass whose XmlRoot lets an LN0 be serialized as a document root of its own in the
    ''' SCL namespace. It adds no members, so its XML content matches tLN0.
    ''' </summary>
    <Serializable()>
    <XmlType(AnonymousType:=True)>
    <XmlRoot(Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)>
    Public Class LN0
        Inherits tLN0
    End Class
#End Region

#Region "DataTypeTemplates"

    ''' <summary>
    ''' XmlRoot lets the type library be serialized on its own as a DataTypeTemplates root. Each
    ''' array is written as repeated LNodeType, DOType, DAType or EnumType children, and a Nothing
    ''' array contributes no elements.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    <XmlRoot("DataTypeTemplates", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)>
    Public Class tDataTypeTemplates

        <XmlElement("LNodeType")>
        Public LNodeTypes() As tLNodeType

        <XmlElement("DOType")>
        Public DOTypes() As tDOType

        <XmlElement("DAType")>
        Public DATypes() As tDAType

        <XmlElement("EnumType")>
        Public EnumTypes() As tEnumType
    End Class
#End Region

#Region "DAType"
    ''' <summary>
    ''' Structured attribute type made of BDA children. iedType is optional and emitted only with
    ''' non-empty text.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDAType
        Inherits tIDNaming

        <XmlElement("BDA")>
        Public BDAs() As tBDA


        Private m_IEDType As String = String.Empty

        <XmlAttribute("iedType", DataType:="normalizedString")>
        Public Property IEDType() As String
            Get
                Return m_IEDType
            End Get
            Set(ByVal Value As String)

                IEDTypeSpecified = Not (String.IsNullOrEmpty(Value))
                m_IEDType = Value
            End Set
        End Property

        <XmlIgnore()>
        Public IEDTypeSpecified As Boolean = False
    End Class

    ''' <summary>
    ''' Everything this class serializes comes from tAbstractDataAttribute.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tBDA
        Inherits tAbstractDataAttribute
    End Class
#End Region

#Region "DO"

    ''' <summary>
    ''' name and type are written each time, even when empty. accessControl appears only with text.
    ''' transient appears once assigned, so Transient = False still writes transient="false".
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDO
        Inherits tUnNaming

        <XmlAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        <XmlAttribute("type", DataType:="normalizedString")>
        Public Type As String = String.Empty

        Private m_AccessControl As String = String.Empty

        <XmlAttribute("accessControl", DataType:="normalizedString")>
        Public Property AccessControl() As String
            Get
                Return m_AccessControl
            End Get
            Set(ByVal value As String)
                AccessControlSpecified = Not (String.IsNullOrEmpty(value))
                m_AccessControl = value
            End Set
        End Property

        <XmlIgnore()>
        Public AccessControlSpecified As Boolean = False

        Private m_Transient As Boolean = False

        <XmlAttribute("transient")>
        Public Property Transient() As Boolean
            Get
                Return m_Transient
            End Get
            Set(ByVal value As Boolean)
                TransientSpecified = True
                m_Transient = value
            End Set
        End Property

        <XmlIgnore()>
        Public TransientSpecified As Boolean = False

    End Class
#End Region

#Region "DOI"
    ''' <summary>
    ''' Instance value of a data attribute, holding Val children, a name written each time, and
    ''' three optional attributes with differing rules.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDAI
        Inherits tUnNaming

        <XmlElement("Val")>
        Public Values() As tVal

        <XmlAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        Private m_sAddr As String = String.Empty

        <XmlAttribute("sAddr", DataType:="normalizedString")>
        Public Property sAddr() As String
            Get
                Return m_sAddr
            End Get
            Set(ByVal value As String)
                ' Empty or Nothing drops sAddr; any text writes it.
                sAddrSpecified = Not String.IsNullOrEmpty(value)
                m_sAddr = value
            End Set
        End Property

        <XmlIgnore()>
        Public sAddrSpecified As Boolean = False


        ''' <summary>
        ''' Starts as Setting, but with ValueKindSpecified False no valKind is written until
        ''' ValueKind is assigned, even if it is assigned Setting.
        ''' </summary>
        Private m_ValueKind As tValKindEnum = tValKindEnum.Setting

        <XmlAttribute("valKind")>
        Public Property ValueKind() As tValKindEnum
            Get
                Return m_ValueKind
            End Get
            Set(ByVal value As tValKindEnum)
                ValueKindSpecified = True
                m_ValueKind = value
            End Set
        End Property

        <XmlIgnore()>
        Public ValueKindSpecified As Boolean = False

        ''' <summary>
        ''' ix is written only after assignment. An index of 0 is emitted when set explicitly and
        ''' omitted when left at its initial 0.
        ''' </summary>
        Private m_DataIndex As UInt32 = 0

        <XmlAttribute("ix")>
        Public Property DataIndex() As UInt32
            Get
                Return m_DataIndex
            End Get
            Set(ByVal value As UInt32)
                DataIndexSpecified = True
                m_DataIndex = value
            End Set
        End Property

        <XmlIgnore()>
        Public DataIndexSpecified As Boolean = False

    End Class

    ''' <summary>
    ''' Sub-data instance that can nest to any depth through its own SDI children.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tSDI
        Inherits tUnNaming

        ''' <summary>
        ''' The two XmlElement attributes map each element name to its class, so one array keeps DAI
        ''' and SDI children in their document order. On writing, the serializer picks the element
        ''' name from each entry's runtime type; only tDAI and tSDI entries have a name mapped here.
        ''' </summary>
        <XmlElement("DAI", GetType(tDAI))>
        <XmlElement("SDI", GetType(tSDI))>
        Public Items() As tUnNaming

        <XmlAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        Private m_DataIndex As UInt32 = 0

        <XmlAttribute("ix")>
        Public Property DataIndex() As UInt32
            Get
                Return m_DataIndex
            End Get
            Set(ByVal Value As UInt32)
                DataIndexSpecified = True
                m_DataIndex = Value
            End Set
        End Property

        <XmlIgnore()>
        Public DataIndexSpecified As Boolean = False

    End Class


    ''' <summary>
    ''' Top-level data object instance. It holds DAI and SDI children in the same mixed-array form
    ''' as tSDI, plus a name written each time, an optional ix and an optional accessControl.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDOI
        Inherits tUnNaming

        <XmlElement("DAI", GetType(tDAI))>
        <XmlElement("SDI", GetType(tSDI))>
        Public Items() As tUnNaming

        <XmlAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        Private m_DataIndex As UInt32 = 0

        <XmlAttribute("ix")>
        Public Property DataIndex() As UInt32
            Get
                Return m_DataIndex
            End Get
            Set(ByVal value As UInt32)
                DataIndexSpecified = True
                m_DataIndex = value
            End Set
        End Property

        <XmlIgnore()>
        Public DataIndexSpecified As Boolean = False


        Private m_AccessControl As String = String.Empty

        <XmlAttribute("accessControl", DataType:="normalizedString")>
        Public Property AccessControl() As String
            Get
                Return m_AccessControl
            End Get
            Set(ByVal value As String)
                ' accessControl follows the string rule: it is emitted only with non-empty text,
                ' and clearing it removes it.
                AccessControlSpecified = Not (String.IsNullOrEmpty(value))
                m_AccessControl = value
            End Set
        End Property

        <XmlIgnore()>
        Public AccessControlSpecified As Boolean = False

    End Class

    ''' <summary>
    ''' Unlike tDO and tDOI, this class declares no name of its own and takes its naming from
    ''' tNaming. It adds only a type attribute, written even when empty.
    ''' </summary>
    <Serializable()>
    <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tSDO
        Inherits tNaming

        <XmlAttribute("type", DataType:="normalizedString")>
        Public Type As String = String.Empty
    End Class
#End Region

End Namespace
