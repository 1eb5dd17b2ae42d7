' Maps part of the SCL schema (the IEC 61850 configuration language) onto classes that
' XmlSerializer turns into and out of XML in the SCL namespace: conducting equipment with its
' terminals and sub-equipment, and the IED with its services, access points, logical nodes and
' servers. Many optional attributes are a property over a private field plus a public XmlIgnore
' flag named after the property with "Specified" added. XmlSerializer writes the attribute only
' when the flag is true and sets the flag when it reads the attribute, and every such setter here
' also raises the flag, so assigning a value is what makes it appear in output. Plain fields
' without a flag are always written, and members that hold objects or arrays appear only when not
' Nothing.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_7
#Region "Equipment"
    ''' <summary>
    ''' Abstract base for equipment that has terminals. The XmlInclude entries let XmlSerializer
    ''' accept a tTransformerWinding or tConductingEquipment where this base type is declared,
    ''' marking the element with xsi:type.
    ''' </summary>
    <Serializable(), _
     XmlInclude(GetType(tTransformerWinding)), _
     XmlInclude(GetType(tConductingEquipment)), _
     XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public MustInherit Class tAbstractConductingEquipment
        Inherits tEquipment
        ''' <summary>
        ''' With XmlElement on an array, each terminal is written as a repeated Terminal element
        ''' directly inside the equipment, with no wrapping element; a Nothing array writes none.
        ''' </summary>
        <XmlElement("Terminal")> _
        Public Terminals() As tTerminal

        ''' <summary>
        ''' Repeated SubEquipment children follow the same rule: Nothing means no elements, an empty
        ''' array also writes none.
        ''' </summary>
        <XmlElement("SubEquipment")> _
        Public SubEquipment() As tSubEquipment

#Region "Constructors"
        ''' <summary>
        ''' Protected so only derived classes can call it; the class is MustInherit, so
        ''' XmlSerializer only ever instantiates the derived types.
        ''' </summary>
        Protected Sub New()
        End Sub

#End Region

    End Class

    ' SCL.XSD, complexType name="Terminal", renamed to tTerminal
    ' The information model points to Substation, VoltageLevel, Bay and ConnectivityNode
    ' However, these references are not available if using a compact file. With the given interface this object is always needed.
    ' Therefore this information model is not correctly reflected. The tags are free text tags in this schema version
    ' In the SCD the fields are automatically composed of the full path in the IED configurator.
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
   Public Class tTerminal
        Inherits tUnNaming

        ' SCL.XML, attribute name="name"
        <XmlAttribute("name", DataType:="normalizedString")>
        Public Name As String = String.Empty

        ' SCL.XML, attribute name="connectivityNode"
        <XmlAttribute("connectivityNode", DataType:="normalizedString")>
        Public ConnectivityNode As String = String.Empty

        ' SCL.XML, attribute name="substationName"
        ' SCCL name/Type "substationNameType"
        <XmlAttribute("substationName", DataType:="normalizedString")>
        Public SubstationName As String = String.Empty
        ''' <summary>
        ''' These string attributes have no Specified flag and start as String.Empty, so a Terminal
        ''' always writes voltageLevelName, bayName and cNodeName, as empty attributes when nothing
        ''' was assigned; only Nothing would drop one.
        ''' </summary>
        <XmlAttribute("voltageLevelName", DataType:="normalizedString")>
        Public VoltageLevelName As String = String.Empty
        <XmlAttribute("bayName", DataType:="normalizedString")>
        Public BayName As String = String.Empty
        <XmlAttribute("cNodeName", DataType:="normalizedString")>
        Public ConnectivityNodeName As String = String.Empty

        ' SCL.XSD, complexType name="no information on potential usage"
        ' Implemented, verified with app_note

    End Class

    ' SCL.XSD, complexType name="SubEquipment", renamed to tSubEquipment
    ' This object is used to identify equipment below a conducting equipment.
    ' If configured all information is available in compact files.
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
   Public Class tSubEquipment
        Inherits tPowerSystemResource

#Region "Member Variables"

        ' SCL.XSD, attribute name="phase"
        ' SCL.XML, attribute name="phase"
        <XmlAttribute("phase")>
        Public Phase As tPhaseEnum = tPhaseEnum.NoPhases

        ' SCL.XSD, non-optional;fixed="false"
        <XmlAttribute("virtual")>
        Public [Virtual] As Boolean = False

#End Region
    End Class

    ' SCL.XSD, complexType name="Function", renamed to tFunction
    ' This object is only available if using a substation section, therefore it is not usable
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tFunction
        Inherits tPowerSystemResource

#Region "Member Variables"

        ' SCL.XSD, element name="SubFunction"
        <XmlElement("SubFunction")>
        Public SubFunctions() As tSubFunction

        ' SCL.XSD, element name="GeneralEquipment"
        <XmlElement("GeneralEquipment")>
        Public GeneralEquipment() As tGeneralEquipment

#End Region
    End Class


#End Region

#Region "IED"

    ' SCL.XSD, complexType name="IED", renamed to tIED
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL"), _
    XmlRoot("IED", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)> _
    Public Class tIED
        Inherits tNaming

#Region "Member Variables"

        ' SCL.XSD, element name="Services"
        <XmlElement("Services")> _
        Public Services As tServices

        ' SCL.XSD, element name="AccessPoint"
        <XmlElement("AccessPoint")> _
        Public AccessPoints() As tAccessPoint

        ' SCL.XSD, attribute name="type"
        <XmlAttribute("type", DataType:="normalizedString")> _
        Public Property Type As String
            Get
                ' Returns the stored value even when TypeSpecified is false, so a reader can't
                ' tell an absent attribute from an explicitly empty one without checking the flag.
                Return Me.m_Type
            End Get
            Set(value As String)
                ' The flag follows the value: assigning "" or Nothing switches the attribute off
                ' again, so setting Type = "X" and then Type = "" writes no type attribute.
                Me.TypeSpecified = (Not String.IsNullOrEmpty(value))
                ' Set after the flag, and XmlSerializer calls this setter when it reads the
                ' attribute, so a parsed type="X" also leaves TypeSpecified true.
                Me.m_Type = value
            End Set
        End Property
        ''' <summary>
        ''' The initializer bypasses the setter, so a new tIED starts with an empty type and no type
        ''' attribute in its output.
        ''' </summary>
        Private m_Type As String = String.Empty
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML while XmlSerializer still finds it by its
        ''' name and uses it to decide whether to write Type.
        ''' </summary>
        <XmlIgnore>
        Public TypeSpecified As Boolean = False

        ' SCL.XSD, attribute name="manufacturer"
        <XmlAttribute("manufacturer", DataType:="normalizedString")> _
        Public Property Manufacturer As String
            Get
                ' Same pattern as Type: the getter returns the raw field whatever the flag says.
                Return Me.m_Manufacturer
            End Get
            Set(value As String)
                ' Only a non-empty manufacturer is written; clearing it to "" removes the
                ' attribute from the output.
                Me.ManufacturerSpecified = (Not String.IsNullOrEmpty(value))
                Me.m_Manufacturer = value
            End Set
        End Property
        ''' <summary>
        ''' Starts empty and unspecified because the field initializer does not run the setter.
        ''' </summary>
        Private m_Manufacturer As String = String.Empty
        <XmlIgnore>
        Public ManufacturerSpecified As Boolean = False

        ' SCL.XSD, attribute name="configVersion"
        <XmlAttribute("configVersion", DataType:="normalizedString")> _
        Public Property ConfigVersion As String
            Get
                ' Same pattern as Type and Manufacturer, applied to configVersion.
                Return Me.m_ConfigVersion
            End Get
            Set(value As String)
                ' A configVersion is emitted only after a non-empty value has been assigned or
                ' read.
                Me.ConfigVersionSpecified = (Not String.IsNullOrEmpty(value))
                Me.m_ConfigVersion = value
            End Set
        End Property
        ''' <summary>
        ''' Initialized directly, so ConfigVersionSpecified stays false until the setter runs.
        ''' </summary>
        Private m_ConfigVersion As String = String.Empty
        <XmlIgnore>
        Public ConfigVersionSpecified As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="Services", renamed to tServices
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tServices

#Region "Member Variables"

        ''' <summary>
        ''' Each service is an object reference; XmlSerializer omits an element whose member is
        ''' Nothing, so a service is declared by creating its object and left out by leaving it
        ''' Nothing.
        ''' </summary>
        <XmlElement("DynAssociation")> _
        Public DynamicAssociations As tServiceYesNo

        ''' <summary>
        ''' SettingGroups carries its own two optional children, SGEdit and ConfSG, rather than a
        ''' flag.
        ''' </summary>
        <XmlElement("SettingGroups")> _
        Public SettingGroups As tServicesSettingGroups

        <XmlElement("GetDirectory")> _
        Public GetDirectory As tServiceYesNo

        <XmlElement("GetDataObjectDefinition")> _
        Public GetDataObjectDefinition As tServiceYesNo

        <XmlElement("DataObjectDirectory")> _
        Public DataObjectDirectory As tServiceYesNo

        <XmlElement("GetDataSetValue")> _
        Public GetDataSetValue As tServiceYesNo

        <XmlElement("SetDataSetValue")> _
        Public SetDataSetValue As tServiceYesNo

        <XmlElement("DataSetDirectory")> _
        Public DataSetDirectory As tServiceYesNo

        ''' <summary>
        ''' Declared as the deepest class of the max chain, so ConfDataSet can carry max,
        ''' maxAttributes and modify.
        ''' </summary>
        <XmlElement("ConfDataSet")> _
        Public ConfigurableDataSets As tServiceWithMaxAndMaxAttributesAndModify

        ''' <summary>
        ''' DynDataSet gets max and maxAttributes but no modify attribute.
        ''' </summary>
        <XmlElement("DynDataSet")> _
        Public DynamicDataSets As tServiceWithMaxAndMaxAttributes

        <XmlElement("ReadWrite")> _
        Public ReadWriteAcess As tServiceYesNo

        <XmlElement("TimerActivatedControl")> _
        Public TimerActivatedControl As tServiceYesNo

        ''' <summary>
        ''' ConfReportControl carries only max; like every tServiceWithMax member, its max is always
        ''' written, as "0" when never set.
        ''' </summary>
        <XmlElement("ConfReportControl")> _
        Public ConfigurableReportControl As tServiceWithMax

        <XmlElement("GetCBValues")> _
        Public GetControlBlockValues As tServiceYesNo

        <XmlElement("ConfLogControl")> _
        Public ConfigurableLogControl As tServiceWithMax

        <XmlElement("ReportSettings")> _
        Public ReportSettings As tReportSettings

        <XmlElement("LogSettings")> _
        Public LogSettings As tLogSettings

        ''' <summary>
        ''' GSESettings holds the inherited cbName and datSet plus appID and dataLabel; each is
        ''' written only once assigned.
        ''' </summary>
        <XmlElement("GSESettings")> _
        Public GooseSettings As tGSESettings

        <XmlElement("SMVSettings")> _
        Public SampledValueSettings As tSMVSettings

        <XmlElement("GSEDir")> _
        Public GooseDirectory As tServiceYesNo

        <XmlElement("GOOSE")> _
        Public GOOSE As tServiceWithMax

        <XmlElement("GSSE")> _
        Public GSSE As tServiceWithMax

        <XmlElement("FileHandling")> _
        Public FileHandling As tServiceYesNo

        ''' <summary>
        ''' ConfLNs writes fixPrefix and fixLnInst every time the element exists, since both are
        ''' plain Boolean fields.
        ''' </summary>
        <XmlElement("ConfLNs")> _
        Public ConfigurableLogicalNodes As tConfLNs

#End Region

    End Class

    ' SCL.XSD, complexType name="ServiceYesNo", renamed to tServiceYesNo
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tServiceYesNo
    End Class

    ' SCL.XSD, anonymous complexType of element name="SettingGroups"
    <Serializable(), _
    XmlType(AnonymousType:=True)> _
    Public Class tServicesSettingGroups

#Region "Member Variables"

        ''' <summary>
        ''' Both children are tServiceYesNo, which has no members: an empty SGEdit or ConfSG element
        ''' is written exactly when the object is not Nothing.
        ''' </summary>
        <XmlElement("SGEdit")> _
        Public Editable As tServiceYesNo

        <XmlElement("ConfSG")> _
        Public Configurable As tServiceYesNo

#End Region

    End Class

    ' SCL.XSD, complexType name="ServiceConfReportControl"
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tServiceWithMaxAndMaxAttributesAndModify
        Inherits tServiceWithMaxAndMaxAttributes

#Region "Member Variables"

        ''' <summary>
        ''' Extends the inherited max and maxAttributes with the modify attribute, using the
        ''' Specified flag pattern.
        ''' </summary>
        <XmlAttribute("modify")> _
        Public Property Modify As Boolean
            Get
                ' Reads True on a fresh object even though nothing has been written, because the
                ' field default is True while the flag is false.
                Return Me.m_Modify
            End Get
            Set(value As Boolean)
                ' The flag is raised for any value, so assigning Modify = True writes
                ' modify="true" even though that equals the default.
                Me.ModifySpecified = True
                Me.m_Modify = value
            End Set
        End Property
        ''' <summary>
        ''' Default True is held in memory only; output gets a modify attribute after the setter
        ''' runs.
        ''' </summary>
        Private m_Modify As Boolean = True
        <XmlIgnore>
        Public ModifySpecified As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="ServiceWithMaxAndMaxAttributes"
    <Serializable(), _
    XmlInclude(GetType(tServiceWithMaxAndMaxAttributesAndModify)), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tServiceWithMaxAndMaxAttributes
        Inherits tServiceWithMax

#Region "Member Variables"

        ''' <summary>
        ''' Adds maxAttributes to the inherited max attribute.
        ''' </summary>
        <XmlAttribute("maxAttributes")> _
        Public Property MaximumAttributes As UInteger
            Get
                Return Me.m_MaximumAttributes
            End Get
            Set(value As UInteger)
                ' Any assignment, including 0, marks the attribute for output, so
                ' MaximumAttributes = 0 writes maxAttributes="0".
                Me.MaximumAttributesSpecified = True
                Me.m_MaximumAttributes = value
            End Set
        End Property
        ''' <summary>
        ''' UInteger defaults to 0 and the flag to false, so a fresh object writes no maxAttributes.
        ''' </summary>
        Private m_MaximumAttributes As UInteger
        <XmlIgnore>
        Public MaximumAttributesSpecified As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="ServiceWithMax"
    <Serializable(), _
    XmlInclude(GetType(tServiceWithMaxAndMaxAttributes)), _
    XmlInclude(GetType(tServiceWithMaxAndMaxAttributesAndModify)), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tServiceWithMax

#Region "Member Variables"

        ''' <summary>
        ''' Plain UInteger field with no flag, so max is always written; a new instance writes
        ''' max="0".
        ''' </summary>
        <XmlAttribute("max")> _
        Public Maximum As UInteger

#End Region

    End Class

    ' SCL.XSD, complexType name="ReportSettings"
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tReportSettings
        Inherits tServiceSettings

#Region "Member Variables"

        ''' <summary>
        ''' Five report options follow the flag pattern, each defaulting to Fix in memory and
        ''' written only once assigned; together with the two inherited from tServiceSettings, a
        ''' ReportSettings element can carry up to seven attributes.
        ''' </summary>
        <XmlAttribute("rptID")> _
        Public Property ReportIdentifier As tServiceSettingsEnum
            Get
                Return Me.m_ReportIdentifier
            End Get
            Set(value As tServiceSettingsEnum)
                ' Assigning Fix still sets the flag, so an explicitly assigned default value
                ' appears in the output.
                Me.ReportIdentifierSpecified = True
                Me.m_ReportIdentifier = value
            End Set
        End Property
        ''' <summary>
        ''' Initialized without the setter, so rptID stays out of the XML until assigned or read.
        ''' </summary>
        Private m_ReportIdentifier As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public ReportIdentifierSpecified As Boolean = False

        ''' <summary>
        ''' Same flag behaviour as rptID, for optFields.
        ''' </summary>
        <XmlAttribute("optFields")> _
        Public Property OptionFields As tServiceSettingsEnum
            Get
                Return Me.m_OptionFields
            End Get
            Set(value As tServiceSettingsEnum)
                Me.OptionFieldsSpecified = True
                Me.m_OptionFields = value
            End Set
        End Property
        Private m_OptionFields As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public OptionFieldsSpecified As Boolean = False

        ''' <summary>
        ''' Same flag behaviour, for bufTime.
        ''' </summary>
        <XmlAttribute("bufTime")> _
        Public Property BufferTime As tServiceSettingsEnum
            Get
                Return Me.m_BufferTime
            End Get
            Set(value As tServiceSettingsEnum)
                Me.BufferTimeSpecified = True
                Me.m_BufferTime = value
            End Set
        End Property
        Private m_BufferTime As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public BufferTimeSpecified As Boolean = False

        ''' <summary>
        ''' Same flag behaviour, for trgOps.
        ''' </summary>
        <XmlAttribute("trgOps")> _
        Public Property TriggerOptions As tServiceSettingsEnum
            Get
                Return Me.m_TriggerOptions
            End Get
            Set(value As tServiceSettingsEnum)
                Me.TriggerOptionsSpecified = True
                Me.m_TriggerOptions = value
            End Set
        End Property
        Private m_TriggerOptions As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public TriggerOptionsSpecified As Boolean = False

        ''' <summary>
        ''' Same flag behaviour, for intgPd.
        ''' </summary>
        <XmlAttribute("intgPd")> _
        Public Property IntegrityPeriod As tServiceSettingsEnum
            Get
                Return Me.m_IntegrityPeriod
            End Get
            Set(value As tServiceSettingsEnum)
                Me.IntegrityPeriodSpecified = True
                Me.m_IntegrityPeriod = value
            End Set
        End Property
        Private m_IntegrityPeriod As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public IntegrityPeriodSpecified As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="LogSettings"
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tLogSettings
        Inherits tServiceSettings

#Region "Member Variables"

        ''' <summary>
        ''' LogSettings uses plain fields, not flagged properties: logEna, trgOps and intgPd are
        ''' always written, showing Fix when never assigned; only the inherited cbName and datSet
        ''' can be left out.
        ''' </summary>
        <XmlAttribute("logEna")> _
        Public LogEnabled As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        ''' <summary>
        ''' The trgOps attribute name matches the one in ReportSettings, but here it is always
        ''' written.
        ''' </summary>
        <XmlAttribute("trgOps")> _
        Public TriggerOptions As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        <XmlAttribute("intgPd")> _
        Public IntegrityPeriod As tServiceSettingsEnum = tServiceSettingsEnum.Fix

#End Region

    End Class

    ' SCL.XSD, complexType name="GSESettings"
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tGSESettings
        Inherits tServiceSettings

#Region "Member Variables"

        ''' <summary>
        ''' appID follows the flag pattern and stays out of the output until assigned or read.
        ''' </summary>
        <XmlAttribute("appID")> _
        Public Property ApplicationIdentifier As tServiceSettingsEnum
            Get
                Return Me.m_ApplicationIdentifier
            End Get
            Set(value As tServiceSettingsEnum)
                Me.ApplicationIdentifierSpecified = True
                Me.m_ApplicationIdentifier = value
            End Set
        End Property
        Private m_ApplicationIdentifier As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public ApplicationIdentifierSpecified As Boolean = False

        ''' <summary>
        ''' dataLabel follows the flag pattern as well.
        ''' </summary>
        <XmlAttribute("dataLabel")> _
        Public Property DataLabel As tServiceSettingsEnum
            Get
                Return Me.m_DataLabel
            End Get
            Set(value As tServiceSettingsEnum)
                Me.DataLabelSpecified = True
                Me.m_DataLabel = value
            End Set
        End Property
        Private m_DataLabel As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public DataLabelSpecified As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="SMVSettings"
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tSMVSettings
        Inherits tServiceSettings

#Region "Member Variables"

        ''' <summary>
        ''' SMVSettings uses plain fields like LogSettings, so svID, optFields and smpRate are
        ''' always emitted, with Fix by default.
        ''' </summary>
        <XmlAttribute("svID")> _
        Public SampledValueIdentifier As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        <XmlAttribute("optFields")> _
        Public OptionFields As tServiceSettingsEnum = tServiceSettingsEnum.Fix

        <XmlAttribute("smpRate")> _
        Public SampleRate As tServiceSettingsEnum = tServiceSettingsEnum.Fix

#End Region

    End Class

    ' SCL.XSD, element name="ConfLNs"
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tConfLNs

#Region "Member Variables"

        ''' <summary>
        ''' Both Booleans are written on every ConfLNs element, as "false" unless changed.
        ''' </summary>
        <XmlAttribute("fixPrefix")> _
        Public PrefixFixed As Boolean = False

        <XmlAttribute("fixLnInst")> _
        Public LogicalNodeInstanceFixed As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="ServiceSettings"
    <Serializable(), _
    XmlInclude(GetType(tSMVSettings)), _
    XmlInclude(GetType(tGSESettings)), _
    XmlInclude(GetType(tLogSettings)), _
    XmlInclude(GetType(tReportSettings)), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public MustInherit Class tServiceSettings

#Region "Member Variables"

        ''' <summary>
        ''' Abstract base shared by the four settings classes named in its XmlInclude list; its
        ''' cbName and datSet attributes use the flag pattern, so they appear only after assignment
        ''' or reading.
        ''' </summary>
        <XmlAttribute("cbName")> _
        Public Property ControlBlockName As tServiceSettingsEnum
            Get
                Return Me.m_ControlBlockName
            End Get
            Set(value As tServiceSettingsEnum)
                ' The flag is set for any enum value, Fix included.
                Me.ControlBlockNameSpecified = True
                Me.m_ControlBlockName = value
            End Set
        End Property
        ''' <summary>
        ''' Starts as Fix, with cbName absent from the output.
        ''' </summary>
        Private m_ControlBlockName As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public ControlBlockNameSpecified As Boolean = False

        <XmlAttribute("datSet")> _
        Public Property DataSet As tServiceSettingsEnum
            Get
                Return Me.m_DataSet
            End Get
            Set(value As tServiceSettingsEnum)
                ' Same as cbName: any assignment makes datSet appear in the output.
                Me.DataSetSpecified = True
                Me.m_DataSet = value
            End Set
        End Property
        Private m_DataSet As tServiceSettingsEnum = tServiceSettingsEnum.Fix
        <XmlIgnore>
        Public DataSetSpecified As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="AccessPoint", renamed to tAccessPoint
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tAccessPoint
        Inherits tNaming

#Region "Member Variables"

        ''' <summary>
        ''' One array holds both child kinds in document order. When reading, the element name LN or
        ''' Server picks whether a tLN or a tServer is created; when writing, the runtime type of
        ''' each item picks the element name.
        ''' </summary>
        <XmlElement("LN", GetType(tLN)), _
        XmlElement("Server", GetType(tServer))> _
        Public Items() As tUnNaming

        ''' <summary>
        ''' Router and clock use the flag pattern, so neither attribute is written on a fresh access
        ''' point even though both read False.
        ''' </summary>
        <XmlAttribute("router")> _
        Public Property Router As Boolean
            Get
                Return Me.m_Router
            End Get
            Set(value As Boolean)
                ' Assigning False still raises the flag, which writes router="false".
                Me.RouterSpecified = True
                Me.m_Router = value
            End Set
        End Property
        Private m_Router As Boolean = False
        <XmlIgnore>
        Public RouterSpecified As Boolean = False

        <XmlAttribute("clock")> _
        Public Property clock As Boolean
            Get
                Return Me.m_clock
            End Get
            Set(value As Boolean)
                ' Same as Router: any assignment makes clock appear in the output.
                Me.clockSpecified = True
                Me.m_clock = value
            End Set
        End Property
        Private m_clock As Boolean = False
        <XmlIgnore>
        Public clockSpecified As Boolean = False

#End Region

    End Class

    ' SCL.XSD, complexType name="LN", renamed to tLN
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL"), _
    XmlRoot("LN", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)> _
    Public Class tLN
        Inherits tAnyLN

#Region "Member Variables"

        ''' <summary>
        ''' lnClass, inst and prefix have no flags: lnClass and prefix are written even when empty,
        ''' and inst is always written, "0" if never set.
        ''' </summary>
        <XmlAttribute("lnClass")> _
        Public [Class] As String = String.Empty

        ''' <summary>
        ''' UInteger, so an instance number can't be negative; a value outside its range fails when
        ''' the XML is read.
        ''' </summary>
        <XmlAttribute("inst")> _
        Public Instance As UInteger

        <XmlAttribute("prefix", DataType:="normalizedString")> _
        Public Prefix As String = String.Empty

#End Region

    End Class

    ' SCL.XSD, complexType name="Server", renamed to tServer
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tServer
        Inherits tUnNaming

#Region "Member Variables"

        ''' <summary>
        ''' Authentication is a single optional child, omitted while Nothing.
        ''' </summary>
        <XmlElement("Authentication")> _
        Public Authentication As tServerAuthentication

        ''' <summary>
        ''' LDevice and Association are repeated children written straight under Server, none when
        ''' the array is Nothing.
        ''' </summary>
        <XmlElement("LDevice")> _
        Public LogicalDevices() As tLDevice

        <XmlElement("Association")> _
        Public Associations() As tAssociation

        ''' <summary>
        ''' Uses the flag pattern: the 30 held by default is not written until Timeout is assigned
        ''' or read from XML.
        ''' </summary>
        <XmlAttribute("timeout")> _
        Public Property Timeout As UInteger
            Get
                Return Me.m_Timeout
            End Get
            Set(value As UInteger)
                ' Setting Timeout = 30 explicitly still writes timeout="30".
                Me.TimeoutSpecified = True
                Me.m_Timeout = value
            End Set
        End Property
        ''' <summary>
        ''' Set by the initializer without raising the flag, so the getter reports 30 for an IED
        ''' whose XML had no timeout attribute.
        ''' </summary>
        Private m_Timeout As UInteger = 30UI
        <XmlIgnore>
        Public TimeoutSpecified As Boolean = False

#End Region

    End Class

#End Region

End Namespace
