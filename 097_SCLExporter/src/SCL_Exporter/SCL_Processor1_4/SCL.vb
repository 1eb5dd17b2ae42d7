' Maps SCL XML documents onto classes that System.Xml.Serialization can read and write. The SCL
' root holds a header, substations, communication, IEDs and data type templates, and the
' attributes on each member give the element or attribute name and namespace it uses. Substation
' data nests as Substation, VoltageLevel, Bay and then equipment. Abstract bases use XmlInclude
' lists to name their concrete subclasses. Optional members pair a private field with a property
' whose setter raises a matching ...Specified flag, so XmlSerializer writes the value only after
' it has been assigned.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
''' <summary>
''' Root element of a whole document. XmlRoot gives no element name, so the class name SCL is used,
''' bound to the SCL namespace. Serializing or deserializing a full file starts from this type.
''' </summary>
<Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)> _
Public Class SCL
    Inherits tBaseElement

    <XmlElement("Header")> _
    Public Header As tHeader

    ''' <summary>
    ''' XmlElement on an array means no wrapper element: three sibling Substation elements become a
    ''' three-entry array. A Nothing array writes no Substation element at all. The other array
    ''' members in this file that carry XmlElement behave the same way.
    ''' </summary>
    <XmlElement("Substation")> _
    Public Substations() As tSubstation

    <XmlElement("Communication")> _
    Public Communication As tCommunication

    ''' <summary>
    ''' IED_Helper.Rename_device works on a single tIED of the kind held in this array, walking its
    ''' access points and servers.
    ''' </summary>
    <XmlElement("IED")> _
    Public IEDs() As tIED

    <XmlElement("DataTypeTemplates")> _
    Public DataTypeTemplates As tDataTypeTemplates

End Class


''' <summary>
''' The type also has its own XmlRoot, so a lone Substation element can be serialized without the
''' SCL root around it. tCommunication and tIED do the same.
''' </summary>
<Serializable(), XmlRoot("Substation", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tSubstation
    Inherits tEquipmentContainer

    <XmlElement("VoltageLevel")> _
    Public VoltageLevels() As tVoltageLevel

    <XmlElement("Function")> _
    Public Functions() As tFunction

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tVoltageLevel
    Inherits tEquipmentContainer

    <XmlElement("Voltage")> _
    Public Voltage As tVoltage

    <XmlElement("Bay")> _
    Public Bays() As tBay

End Class

''' <summary>
''' Adds nothing to tValueWithUnit. It exists only so the Voltage element has its own XML type name.
''' </summary>
<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tVoltage
    Inherits tValueWithUnit
End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tBay
    Inherits tEquipmentContainer

    <XmlElement("ConductingEquipment")> _
    Public ConductingEquipment() As tConductingEquipment

    <XmlElement("ConnectivityNode")> _
    Public ConnectivityNodes() As tConnectivityNode

End Class


<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tConductingEquipment
    Inherits tAbstractConductingEquipment

    ''' <summary>
    ''' Starts as an empty string rather than Nothing, and no Specified flag governs it.
    ''' </summary>
    <XmlAttribute("type")> _
    Public Type As String = String.Empty

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tConnectivityNode
    Inherits tLNodeContainer

    <XmlAttribute("pathName", DataType:="normalizedString")> _
    Public PathName As String = String.Empty

End Class


''' <summary>
''' XmlInclude registers the two concrete subclasses. A member declared as this abstract type can
''' then hold either one, and XmlSerializer can write and read it.
''' </summary>
<Serializable(), XmlInclude(GetType(tTransformerWinding)), XmlInclude(GetType(tConductingEquipment)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public MustInherit Class tAbstractConductingEquipment
    Inherits tEquipment

    <XmlElement("Terminal")> _
    Public Terminals() As tTerminal

    <XmlElement("SubEquipment")> _
    Public SubEquipment() As tSubEquipment

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tTerminal
    Inherits tUnNaming

    <XmlAttribute("name", DataType:="normalizedString")> _
    Public Name As String = String.Empty

    <XmlAttribute("connectivityNode", DataType:="normalizedString")> _
    Public ConnectivityNode As String = String.Empty

    <XmlAttribute("substationName", DataType:="normalizedString")> _
    Public SubstationName As String = String.Empty

    <XmlAttribute("voltageLevelName", DataType:="normalizedString")> _
    Public VoltageLevelName As String = String.Empty

    <XmlAttribute("bayName", DataType:="normalizedString")> _
    Public BayName As String = String.Empty

    <XmlAttribute("cNodeName", DataType:="normalizedString")> _
    Public ConnectivityNodeName As String = String.Empty

End Class


<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tSubEquipment
    Inherits tPowerSystemResource

    ''' <summary>
    ''' These value-type attributes have no Specified flag. They are therefore written even at their
    ''' defaults, for example phase as NoPhases and virtual as false.
    ''' </summary>
    <XmlAttribute("phase")> _
    Public Phase As tPhaseEnum = tPhaseEnum.NoPhases

    <XmlAttribute("virtual")> _
    Public [Virtual] As Boolean = False

End Class


<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tFunction
    Inherits tPowerSystemResource

    <XmlElement("SubFunction")> _
    Public SubFunctions() As tSubFunction

    <XmlElement("GeneralEquipment")> _
    Public GeneralEquipment() As tGeneralEquipment

End Class

''' <summary>
''' Lists direct and indirect subclasses, such as tBay through tEquipmentContainer and
''' tConductingEquipment through tAbstractConductingEquipment. A member typed as
''' tPowerSystemResource can therefore carry any of them through serialization.
''' </summary>
<Serializable(), XmlInclude(GetType(tSubFunction)), XmlInclude(GetType(tFunction)), XmlInclude(GetType(tTapChanger)), XmlInclude(GetType(tSubEquipment)), XmlInclude(GetType(tEquipment)), XmlInclude(GetType(tGeneralEquipment)), XmlInclude(GetType(tPowerTransformer)), XmlInclude(GetType(tAbstractConductingEquipment)), XmlInclude(GetType(tTransformerWinding)), XmlInclude(GetType(tConductingEquipment)), XmlInclude(GetType(tEquipmentContainer)), XmlInclude(GetType(tBay)), XmlInclude(GetType(tVoltageLevel)), XmlInclude(GetType(tSubstation)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public MustInherit Class tPowerSystemResource
    Inherits tLNodeContainer
End Class


<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tSubFunction
    Inherits tPowerSystemResource

    ''' <summary>
    ''' A SubFunction can hold GeneralEquipment but has no SubFunction member of its own. Function
    ''' nesting therefore stops one level below tFunction.
    ''' </summary>
    <XmlElement("GeneralEquipment")> _
    Public GeneralEquipment() As tGeneralEquipment

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tGeneralEquipment
    Inherits tEquipment

    <XmlAttribute("type")> _
    Public Type As String = String.Empty

End Class

<Serializable(), XmlInclude(GetType(tGeneralEquipment)), XmlInclude(GetType(tPowerTransformer)), XmlInclude(GetType(tAbstractConductingEquipment)), XmlInclude(GetType(tTransformerWinding)), XmlInclude(GetType(tConductingEquipment)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public MustInherit Class tEquipment
    Inherits tPowerSystemResource

    <XmlAttribute("virtual")> _
    Public [Virtual] As Boolean = False


End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tPowerTransformer
    Inherits tEquipment

    <XmlElement("TransformerWinding")> _
    Public TransformerWindings() As tTransformerWinding

    ''' <summary>
    ''' Enum attribute with no Specified flag. A new transformer writes type as PowerTransformer
    ''' unless changed. tTransformerWinding and tTapChanger default to their own enum members in the
    ''' same way.
    ''' </summary>
    <XmlAttribute("type")> _
    Public Type As tPrimaryApparatusDeviceTypesEnum = tPrimaryApparatusDeviceTypesEnum.PowerTransformer


End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tTransformerWinding
    Inherits tAbstractConductingEquipment


    ''' <summary>
    ''' A single optional child. When it is Nothing, no TapChanger element is written.
    ''' </summary>
    <XmlElement("TapChanger")> _
    Public TapChanger As tTapChanger

    <XmlAttribute("type")> _
    Public Type As tPrimaryApparatusDeviceTypesEnum = tPrimaryApparatusDeviceTypesEnum.PowerTransformerWinding


End Class


<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tTapChanger
    Inherits tPowerSystemResource


    <XmlAttribute("type")> _
    Public Type As tPrimaryApparatusDeviceTypesEnum = tPrimaryApparatusDeviceTypesEnum.LoadTapChanger

    <XmlAttribute("virtual")> _
    Public [Virtual] As Boolean = False

End Class


<Serializable(), XmlInclude(GetType(tBay)), XmlInclude(GetType(tVoltageLevel)), XmlInclude(GetType(tSubstation)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public MustInherit Class tEquipmentContainer
    Inherits tPowerSystemResource

    ''' <summary>
    ''' tSubstation, tVoltageLevel and tBay inherit these two lists, so transformers and general
    ''' equipment can appear at each of those levels.
    ''' </summary>
    <XmlElement("PowerTransformer")> _
    Public PowerTransformers() As tPowerTransformer

    <XmlElement("GeneralEquipment")> _
    Public GeneralEquipment() As tGeneralEquipment


End Class

<Serializable(), XmlRoot("Communication", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tCommunication
    Inherits tUnNaming

    <XmlElement("SubNetwork")> _
    Public SubNetworks() As tSubNetwork

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tSubNetwork
    Inherits tNaming

    ''' <summary>
    ''' The private backing field sits behind the BitRate property. Writes go through the setter, so
    ''' BitRateSpecified stays in step with it.
    ''' </summary>
    Private m_BitRate As tBitRateInMbPerSec
    <XmlElement("BitRate")> _
    Public Property BitRate() As tBitRateInMbPerSec
        Get
            Return m_BitRate
        End Get
        Set(ByVal value As tBitRateInMbPerSec)
            ' Any assignment raises the flag, including one of Nothing.
            BitRateSpecified = True
            m_BitRate = value
        End Set
    End Property
    ''' <summary>
    ''' XmlSerializer checks a public Boolean named after a member plus "Specified" before writing
    ''' that member. While it is False, BitRate is left out. When a BitRate element is read, the
    ''' serializer sets the flag to True. XmlIgnore keeps the flag itself out of the XML.
    ''' </summary>
    <XmlIgnore()> _
    Public BitRateSpecified As Boolean = False

    Private m_ConnectedAccessPoints() As tConnectedAP
    <XmlElement("ConnectedAP")> _
    Public Property ConnectedAccessPoints() As tConnectedAP()
        Get
            Return m_ConnectedAccessPoints
        End Get
        Set(ByVal value As tConnectedAP())
            ' Here the flag follows whether the array exists. Assigning Nothing clears it. An
            ' empty zero-length array counts as specified but produces no ConnectedAP elements.
            ConnectedAccessPointsSpecified = value IsNot Nothing
            m_ConnectedAccessPoints = value
        End Set
    End Property
    <XmlIgnore()> _
    Public ConnectedAccessPointsSpecified As Boolean = False

    Private m_Type As String = String.Empty
    <XmlAttribute("type", DataType:="normalizedString")> _
    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal value As String)
            ' Nothing or an empty string clears the flag, so the type attribute is left out.
            ' Setting "X" writes type="X". Setting it back to an empty string later removes the
            ' attribute again. tIED's Type, Manufacturer and ConfigVersion follow the same rule.
            TypeSpecified = Not String.IsNullOrEmpty(value)
            m_Type = value
        End Set
    End Property
    <XmlIgnore()> _
    Public TypeSpecified As Boolean = False

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tBitRateInMbPerSec
    Inherits tValueWithUnit
End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tConnectedAP
    Inherits tUnNaming

    ''' <summary>
    ''' Unlike the XmlElement arrays, XmlArrayItem without XmlElement produces a wrapper element
    ''' named after the member. For example, it writes &lt;Address&gt;&lt;P
    ''' type="t"&gt;v&lt;/P&gt;&lt;/Address&gt;, with one P per entry.
    ''' </summary>
    <XmlArrayItem("P", IsNullable:=False)> _
    Public Address() As tP

    <XmlElement("GSE")> _
    Public Goose() As tGSE

    <XmlElement("SMV")> _
    Public SampledValues() As tSMV

    <XmlElement("PhysConn")> _
    Public PhysicalConnections() As tPhysConn

    ''' <summary>
    ''' The connected device and access point are referred to by name, as plain strings.
    ''' </summary>
    <XmlAttribute("iedName", DataType:="normalizedString")> _
    Public IEDName As String = String.Empty

    <XmlAttribute("apName", DataType:="normalizedString")> _
    Public AccessPointName As String = String.Empty

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tP

    <XmlAttribute("type")> _
    Public Type As String = String.Empty

    ''' <summary>
    ''' XmlText places Value as the text content of the P element, while Type becomes its attribute.
    ''' An entry with Type "t" and Value "v" is written as &lt;P type="t"&gt;v&lt;/P&gt;.
    ''' </summary>
    <XmlText(DataType:="normalizedString")> _
    Public Value As String = String.Empty

End Class


<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tGSE
    Inherits tControlBlock

    ''' <summary>
    ''' Both durations are optional single elements. When either is Nothing, that element is not
    ''' written.
    ''' </summary>
    <XmlElement("MinTime")> _
    Public MinimumTime As tDurationInMilliSec

    <XmlElement("MaxTime")> _
    Public MaximumTime As tDurationInMilliSec

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tSMV
    Inherits tControlBlock
End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tPhysConn

    ''' <summary>
    ''' XmlElement here writes each P directly under PhysConn with no wrapper. tConnectedAP.Address,
    ''' by contrast, nests its P items inside an Address element.
    ''' </summary>
    <XmlElement("P")> _
    Public P() As tP

    <XmlAttribute("type", DataType:="normalizedString")> _
    Public Type As String = String.Empty

End Class

<Serializable(), XmlRoot("IED", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tIED
    Inherits tNaming

    <XmlElement("Services")> _
    Public Services As tServices

    <XmlElement("AccessPoint")> _
    Public AccessPoints() As tAccessPoint

    Private m_Type As String = String.Empty
    <XmlAttribute("type", DataType:="normalizedString")> _
    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(ByVal value As String)
            ' An IED with an empty type leaves out the attribute entirely instead of writing
            ' type="".
            TypeSpecified = Not String.IsNullOrEmpty(value)
            m_Type = value
        End Set
    End Property
    <XmlIgnore()> _
    Public TypeSpecified As Boolean = False

    Private m_Manufacturer As String = String.Empty
    <XmlAttribute("manufacturer", DataType:="normalizedString")> _
    Public Property Manufacturer() As String
        Get
            Return m_Manufacturer
        End Get
        Set(ByVal value As String)
            ManufacturerSpecified = Not String.IsNullOrEmpty(value)
            m_Manufacturer = value
        End Set
    End Property
    <XmlIgnore()> _
    Public ManufacturerSpecified As Boolean = False

    Private m_ConfigVersion As String = String.Empty
    <XmlAttribute("configVersion", DataType:="normalizedString")> _
    Public Property ConfigVersion() As String
        Get
            Return m_ConfigVersion
        End Get
        Set(ByVal value As String)
            ConfigVersionSpecified = Not String.IsNullOrEmpty(value)
            m_ConfigVersion = value
        End Set
    End Property
    <XmlIgnore()> _
    Public ConfigVersionSpecified As Boolean = False


End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServices

    ''' <summary>
    ''' Each capability is an optional child element. Any member left as Nothing is omitted from the
    ''' Services output.
    ''' </summary>
    <XmlElement("DynAssociation")> _
    Public DynamicAssociations As tServiceYesNo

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
    ''' This member uses the most derived service type, which carries max, maxAttributes and modify.
    ''' </summary>
    <XmlElement("ConfDataSet")> _
    Public ConfigurableDataSets As tServiceWithMaxAndMaxAttributesAndModify

    <XmlElement("DynDataSet")> _
    Public DynamicDataSets As tServiceWithMaxAndMaxAttributes

    <XmlElement("ReadWrite")> _
    Public ReadWriteAcess As tServiceYesNo

    <XmlElement("TimerActivatedControl")> _
    Public TimerActivatedControl As tServiceYesNo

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

    <XmlElement("ConfLNs")> _
    Public ConfigurableLogicalNodes As tConfLNs

End Class

''' <summary>
''' The class has no members, so it serializes as an empty element. The element being present or
''' absent, controlled by whether the field is Nothing, is the only information it carries.
''' </summary>
<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceYesNo
End Class

''' <summary>
''' AnonymousType marks this as a type with no name of its own in the schema, used only by the
''' SettingGroups element.
''' </summary>
<Serializable(), XmlType(AnonymousType:=True)> _
Public Class tServicesSettingGroups
    <XmlElement("SGEdit")> _
    Public Editable As tServiceYesNo

    <XmlElement("ConfSG")> _
    Public Configurable As tServiceYesNo

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMaxAndMaxAttributesAndModify
    Inherits tServiceWithMaxAndMaxAttributes

    ''' <summary>
    ''' The field starts as True, but ModifySpecified starts as False. The modify attribute is
    ''' therefore not written until the setter runs, and assigning True still writes modify="true".
    ''' </summary>
    Private m_Modify As Boolean = True
    <XmlAttribute("modify")> _
    Public Property Modify() As Boolean
        Get
            Return m_Modify
        End Get
        Set(ByVal value As Boolean)
            ModifySpecified = True
            m_Modify = value
        End Set
    End Property
    <XmlIgnore()> _
    Public ModifySpecified As Boolean = False

End Class

''' <summary>
''' XmlInclude lets a member declared with this type carry the derived type that adds modify.
''' </summary>
<Serializable(), XmlInclude(GetType(tServiceWithMaxAndMaxAttributesAndModify)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMaxAndMaxAttributes
    Inherits tServiceWithMax

    ''' <summary>
    ''' The flag records that a value was assigned, not what the value is. Assigning 0 still writes
    ''' maxAttributes="0", while never assigning it leaves the attribute out.
    ''' </summary>
    Private m_MaximumAttributes As UInt32
    <XmlAttribute("maxAttributes")> _
    Public Property MaximumAttributes() As UInt32
        Get
            Return m_MaximumAttributes
        End Get
        Set(ByVal value As UInt32)
            MaximumAttributesSpecified = True
            m_MaximumAttributes = value
        End Set
    End Property
    <XmlIgnore()> _
    Public MaximumAttributesSpecified As Boolean = False

End Class

''' <summary>
''' Base of the service-limit types. Its XmlInclude lists both derived levels, so any of them can
''' sit in a tServiceWithMax member.
''' </summary>
<Serializable(), XmlInclude(GetType(tServiceWithMaxAndMaxAttributes)), XmlInclude(GetType(tServiceWithMaxAndMaxAttributesAndModify)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tServiceWithMax

    ''' <summary>
    ''' There is no Specified flag here, so max is always written. An instance whose Maximum is
    ''' never set writes max="0".
    ''' </summary>
    <XmlAttribute("max")> _
    Public Maximum As UInt32

End Class
End Namespace
