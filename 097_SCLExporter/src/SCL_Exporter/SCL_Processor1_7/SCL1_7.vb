Imports System.ComponentModel
Imports System.Xml.Serialization

#Disable Warning

Namespace SCL_Exporter.SCL_Processor1_7
   ''' <summary>
   '''   <para>
   '''     This element is used to define a data attribute type (basic, enumerated or structured), which corresponds to a data attribute.
   '''     A data attribute of the bType "Enum" (enumerated) refers to an enumeration, while a data attribute of the bType "Struct" (structured)
   '''     refers to a structured DATypeDefinition
   '''   </para>
   '''   <para>
   '''     bType = Basic Type according to ACSI Edition 2007
   '''     Enum = Enumerated Type
   '''     Struct = Structured Type
   '''   </para>
   '''   <para>
   '''     Xml element: "DA"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tDA
      Inherits tAbstractDataAttribute

      ''' <summary>
      '''   Data change: see definition in 6.2.2.3 in IEC 61850-7-2.
      ''' </summary>
      <DefaultValue(False)>
      <XmlAttribute("dchg")>
      Public DataChange As Boolean = False ' default value "false"


      ''' <summary>
      '''   Quality change as defined in 6.2.2.9 in IEC 61850-7-2.
      ''' </summary>
      <DefaultValue(False)>
      <XmlAttribute("qchg")>
      Public QualityChange As Boolean = False ' default value "false"

      ''' <summary>
      '''   Data update when no Data change and no quality change.
      ''' </summary>
      <DefaultValue(False)>
      <XmlAttribute("dupd")>
      Public DataUpdate As Boolean = False ' default value "false"

      ''' <summary>
      '''   Functional constraint.
      ''' </summary>
      <XmlAttribute("fc")>
      Public FunctionalConstraint As tFCEnum

   End Class

   ''' <summary><para>
   ''' This complex type represents a specific type of a data object. The data object type specifies within the SDO
   ''' element a subordinate data object with name contained in the instance of the type, while the recursive DA
   ''' element specifies a data attribute with name according to the data attribute type. Finally the attributes
   ''' IedType and cdc specify the allowed IED Type and the common data class
   ''' </para><para>
   ''' Xml element: "DOType"
   ''' </para></summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tDOType
      Inherits tIDNaming

      ''' <summary>
      '''   Sequence of subordinate DA or SDO elements.
      ''' </summary>
      <XmlElement("DA", GetType(tDA)),
XmlElement("SDO", GetType(tSDO))>
      Public Items() As tBaseElement

      ''' <summary>
      '''   Common data class (PICOM: EP1019).
      ''' </summary>
      <XmlAttribute("cdc")>
      Public CDC As String


      Private m_IEDType As String = String.Empty

      ''' <summary>
      ''' The name must stay the property name followed by Specified, or XmlSerializer stops using
      ''' it to decide whether iedType is written.
      ''' </summary>
      <XmlIgnore>
      Public IEDTypeSpecified As Boolean = False
      ''' <summary>
      '''   IED type: this attribute optionally restricts the use of this data object type to IEDs of this type.
      ''' </summary>
      <XmlAttribute("iedType", DataType:="normalizedString")>
      Public Property IEDType As String
         Get
            Return m_IEDType
         End Get
         Set(value As String)
            ' Nothing and String.Empty both clear the flag, so an empty iedType is never written.
            ' A non-empty value turns the flag on.
            IEDTypeSpecified = Not String.IsNullOrEmpty(value)
            m_IEDType = value
         End Set
      End Property

      ''' <summary>
      ''' XmlSerializer creates instances through this public parameterless constructor, so keep it
      ''' if other constructors are added.
      ''' </summary>
      Public Sub New()
         MyBase.New()
         ' cdc is a plain field, so starting it as String.Empty means cdc is always written, as an
         ' empty attribute when never assigned. A file without cdc reads back as empty rather than
         ' Nothing.
         CDC = String.Empty
      End Sub


   End Class

   ''' <summary>
   '''   <para>
   '''     This complex type represents a specific type of a logical node. The logical node type specifies zero or more
   '''     DO elements.
   '''   </para>
   '''   <para>
   '''     Xml element: "LNodeType"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tLNodeType
      Inherits tIDNaming

      ''' <summary>
      '''   Data object of this logical node.
      ''' </summary>
      <XmlElement("DO")>
      Public DOs() As tDO

      ''' <summary>
      '''   The logical node class
      ''' </summary>
      <XmlAttribute("lnClass")>
      Public [Class] As String

      Private m_iedType As String = String.Empty

      <XmlIgnore>
      Public iedTypeSpecified As Boolean = False
      ''' <summary>
      '''   IED type: this attribute optionally restricts the use of this logical node type to IEDs of this type.
      ''' </summary>
      <XmlAttribute("iedType", DataType:="normalizedString")>
      Public Property iedType As String
         Get
            Return m_iedType
         End Get
         Set(value As String)
            ' Nothing or String.Empty leaves iedType out, and a non-empty value writes it.
            iedTypeSpecified = Not String.IsNullOrEmpty(value)
            m_iedType = value
         End Set
      End Property


      Public Sub New()
         MyBase.New()
         ' lnClass is a plain field started as String.Empty, so it is always written, empty if
         ' never assigned.
         [Class] = String.Empty
      End Sub
   End Class


   ''' <summary>
   '''   <para>
   '''     The base type for all tags
   '''   </para>
   '''   <para>
   '''     Xml element: "Base"
   '''   </para>
   ''' </summary>
   ''' <remarks>
   '''   It allows for source information through the use of the Text element
   '''   classes derived from BaseElement allows for the currently used attributes in SCL, binding this type with its descendants
   ''' </remarks>
   <Serializable()>
   <XmlInclude(GetType(tIDNaming))>
   <XmlInclude(GetType(tEnumType))>
   <XmlInclude(GetType(tDAType))>
   <XmlInclude(GetType(tDOType))>
   <XmlInclude(GetType(tLNodeType))>
   <XmlInclude(GetType(tNaming))>
   <XmlInclude(GetType(tSDO))>
   <XmlInclude(GetType(tSubNetwork))>
   <XmlInclude(GetType(tControl))>
   <XmlInclude(GetType(tControlWithIEDName))>
   <XmlInclude(GetType(tSampledValueControl))>
   <XmlInclude(GetType(tGSEControl))>
   <XmlInclude(GetType(tControlWithTriggerOpt))>
   <XmlInclude(GetType(tLogControl))>
   <XmlInclude(GetType(tReportControl))>
   <XmlInclude(GetType(tDataSet))>
   <XmlInclude(GetType(tAccessPoint))>
   <XmlInclude(GetType(tIED))>
   <XmlInclude(GetType(tLNodeContainer))>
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
   <XmlInclude(GetType(tUnNaming))>
   <XmlInclude(GetType(tDO))>
   <XmlInclude(GetType(tAbstractDataAttribute))>
   <XmlInclude(GetType(tBDA))>
   <XmlInclude(GetType(tDA))>
   <XmlInclude(GetType(tCommunication))>
   <XmlInclude(GetType(tSCLControl))>
   <XmlInclude(GetType(tSettingControl))>
   <XmlInclude(GetType(tInputs))>
   <XmlInclude(GetType(tDAI))>
   <XmlInclude(GetType(tSDI))>
   <XmlInclude(GetType(tDOI))>
   <XmlInclude(GetType(tControlBlock))>
   <XmlInclude(GetType(tSMV))>
   <XmlInclude(GetType(tGSE))>
   <XmlInclude(GetType(tConnectedAP))>
   <XmlInclude(GetType(tRptEnabled))>
   <XmlInclude(GetType(tAnyLN))>
   <XmlInclude(GetType(tLN0))>
   <XmlInclude(GetType(tLN))>
   <XmlInclude(GetType(tLDevice))>
   <XmlInclude(GetType(tServer))>
   <XmlInclude(GetType(tTerminal))>
   <XmlInclude(GetType(tLNode))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tBaseElement

      ''' <summary>
      '''     Foreign namespace element.
      ''' </summary>
      <XmlAnyElement()>
      Public Any() As System.Xml.XmlElement

      ''' <summary>
      '''   Source information in textual form.
      ''' </summary>
      <XmlElement("Text")>
      Public Text As tText

      ''' <summary>
      '''   Private information; shall not be processed.
      ''' </summary>
      <XmlElement("Private")>
      Public [Private]() As tPrivate

      ''' <summary>
      '''   Foreign namespace attribute.
      ''' </summary>
      <XmlAnyAttribute()>
      Public AnyAttr() As System.Xml.XmlAttribute

      ''' <summary>
      ''' The constructor is protected because the class is MustInherit. The serializer only creates
      ''' the derived types listed in the XmlInclude attributes, and that list is what lets arrays
      ''' typed as tBaseElement hold them. A type left off the list makes serialization fail when an
      ''' instance of it is reached through a base-typed member.
      ''' </summary>
      Protected Sub New()
      End Sub
   End Class

   ''' <summary>
   '''   This type defines the structure of a SCL file name.
   '''   The file name shall be as in IEC 61850-6: "Ed1", "_", identifier [, "." version, release].[a-zA-Z]{3}
   '''   [a, a, a]{3} is used to specify file types, e.g. ‘ssd’, ‘icd’, ‘scd’, ‘iid’, ‘cid’.
   '''   The default version is 00 - 99, the default release is 00 – 27 and can be discretionarily
   '''   extended by the users for manufacturer-specific purposes.
   '''  <para>
   '''    Xml element: "Header"
   '''  </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tHeader

      ''' <summary>
      '''   Header information in a textual form.
      ''' </summary>
      <XmlElement("Text")>
      Public Text As tText


      ''' <summary>
      '''   Array of tags "Hitem".
      ''' </summary>
      <XmlArrayItem("Hitem", IsNullable:=False)>
      Public History() As tHitem


      ''' <summary>
      '''   Header identifier.
      ''' </summary>
      <XmlAttribute("id", DataType:="normalizedString")>
      Public Identifier As String

      ''' <summary>
      '''   Version.
      ''' </summary>
      <XmlAttribute("version", DataType:="normalizedString")>
      Public Version As String

      ''' <summary>
      '''   Revision.
      ''' </summary>
      <XmlAttribute("revision", DataType:="normalizedString")>
      Public Revision As String

      ''' <summary>
      '''   Tool identifier.
      ''' </summary>
      <XmlAttribute("toolID", DataType:="normalizedString")>
      Public ToolIdentifier As String

      ''' <summary>
      '''   Defines the name structure of a SCL file.<remarks>
      '''     Default = IEDName
      '''   </remarks>
      ''' </summary>
      <XmlAttribute("nameStructure")>
      Public NameStructure As tHeaderNameStructure

      ''' <summary>
      ''' These four are plain fields, so starting them as String.Empty means id, version, revision
      ''' and toolID are always written, empty until set. nameStructure has no Specified flag and is
      ''' written with whatever value it holds.
      ''' </summary>
      Public Sub New()
         Identifier = String.Empty
         Version = String.Empty
         Revision = String.Empty
         ToolIdentifier = String.Empty
      End Sub
   End Class

   ''' <summary>
   '''   This class defines a double with a specified unit, expressed in the attribute units.
   '''   The value is stored as a double or long whereby the multiplier describes the
   '''   actual scale. By this an exact value is represented and rounding problems are prevented.
   ''' </summary>
   ''' <remarks>
   '''   <para>
   '''     m: milli s: seconds Xml element: "DurationInSec"
   '''     Xml element: "DurationInMs"
   '''   </para>
   '''   <para>
   '''     Milliseconds for the allowed time duration. Milliseconds is a UNIT defined in IEC 61850-7-3
   '''     As UML class, "ValueWithUnit" should be a pure abstract class or no class
   '''   </para>
   ''' </remarks>
   <Serializable()>
   <XmlInclude(GetType(tDurationInMilliSec))>
   <XmlInclude(GetType(tDurationInSec))>
   <XmlInclude(GetType(tBitRateInMbPerSec))>
   <XmlInclude(GetType(tVoltage))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tValueWithUnit
      ''' <summary>
      '''   Unit of the value.
      ''' </summary>
      <XmlAttribute("unit")>
      Public Unit As tSIUnitEnum

      ''' <summary>
      ''' Starts as None with the flag False, so a new value is written with only its unit and its
      ''' text.
      ''' </summary>
      Private m_Multiplier As tUnitMultiplierEnum = tUnitMultiplierEnum.None

      <XmlIgnore>
      Public MultiplierSpecified As Boolean = False
      ''' <summary>
      '''   Multiplier like kilo, milli etc.
      ''' </summary>
      <XmlAttribute("multiplier")>
      Public Property Multiplier As tUnitMultiplierEnum
         Get
            Return m_Multiplier
         End Get
         Set(value As tUnitMultiplierEnum)
            ' Only a value other than None is flagged, so None is never written as a multiplier.
            ' Setting None after another value also clears the flag.
            MultiplierSpecified = value <> tUnitMultiplierEnum.None
            m_Multiplier = value
         End Set
      End Property

      ''' <summary>
      '''   Value of the element.
      ''' </summary>
      <XmlText()>
      Public Value As Decimal
   End Class


   ''' <summary>
   '''   <para>
   '''     This class is used to present a Text for all free text elements in SCL
   '''   </para>
   '''   <para>
   '''     Xml element: "Text"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tText
      Inherits tAnyContentFromOtherNamespace

      ''' <summary>
      '''   Address of a source document below /SCL/Private.
      ''' </summary>
      <XmlAttribute("source", DataType:="anyURI")>
      Public Source As String

      ''' <summary>
      ''' source is a plain field here, unlike tPrivate.Source, so it is always written, as
      ''' source="" when never set.
      ''' </summary>
      Public Sub New()
         Source = String.Empty
      End Sub


   End Class

   ''' <summary>
   '''   <para>
   '''     This class is a base class for all classes with mixed content from other namespaces
   '''   </para>
   '''   <para>
   '''     Xml element: "Base"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tLog))>
   <XmlInclude(GetType(tAccessControl))>
   <XmlInclude(GetType(tHitem))>
   <XmlInclude(GetType(tPrivate))>
   <XmlInclude(GetType(tText))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tAnyContentFromOtherNamespace
      ''' <summary>
      '''   Foreign namespace element.
      ''' </summary>
      <XmlAnyElement()>
      Public Any() As System.Xml.XmlNode

      ''' <summary>
      '''   Foreign namespace attribute.
      ''' </summary>
      <XmlAnyAttribute()>
      Public AnyAttr() As System.Xml.XmlAttribute

      ''' <summary>
      '''   Text element.
      ''' </summary>
      <XmlText()>
      Public Text As String
   End Class


   ''' <summary>
   '''   This class is used to present a change done on the SCL file for all free text elements in SCL
   '''   Xml element: "Hitem"
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tHitem
      Inherits tAnyContentFromOtherNamespace

      ''' <summary>
      '''   Version.
      ''' </summary>
      <XmlAttribute("version", DataType:="normalizedString")>
      Public Version As String

      ''' <summary>
      '''   Revision.
      ''' </summary>
      <XmlAttribute("revision", DataType:="normalizedString")>
      Public Revision As String

      ''' <summary>
      '''   Date-Time value when this change was performed.
      ''' </summary>
      <XmlAttribute("when", DataType:="normalizedString")>
      Public [When] As String

      ''' <summary>
      '''   User login name.
      ''' </summary>
      <XmlAttribute("who", DataType:="normalizedString")>
      Public Who As String

      ''' <summary>
      '''   Name or title of a change.
      ''' </summary>
      <XmlAttribute("what", DataType:="normalizedString")>
      Public What As String


      ''' <summary>
      '''   Description of the reason for this change.
      ''' </summary>
      <XmlAttribute("why", DataType:="normalizedString")>
      Public Why As String

      ''' <summary>
      ''' All six change-history attributes start as String.Empty, so every Hitem writes all of
      ''' them, empty where unassigned. A file that lacks one reads back as empty rather than
      ''' Nothing.
      ''' </summary>
      Public Sub New()
         Version = String.Empty
         Revision = String.Empty
         [When] = String.Empty
         Who = String.Empty
         What = String.Empty
         Why = String.Empty
      End Sub
   End Class

   ''' <summary>
   '''   This Class is used for private elements that can be extended in all areas of the SCL file.
   '''   <para>
   '''     All attributes and children of this class shall be ignored in
   '''   </para>
   '''   <para>
   '''     the next system configuration process.
   '''   </para>
   '''   <para>
   '''     Xml element: "Private"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tPrivate
      Inherits tAnyContentFromOtherNamespace

      Private m_Type As String = String.Empty

      <XmlIgnore>
      Public TypeSpecified As Boolean = False
      ''' <summary>
      '''   Type of the field.
      ''' </summary>
      <XmlAttribute("type", DataType:="normalizedString")>
      Public Property Type As String
         Get
            Return m_Type
         End Get
         Set(value As String)
            ' Nothing or String.Empty leaves type out of the Private element.
            TypeSpecified = Not String.IsNullOrEmpty(value)
            m_Type = value
         End Set
      End Property


      Private m_Source As String = String.Empty

      <XmlIgnore>
      Public SourceSpecified As Boolean = False
      ''' <summary>
      '''   Address of a source document below /SCL/Private.
      ''' </summary>
      <XmlAttribute("source", DataType:="anyURI")>
      Public Property Source As String
         Get
            Return m_Source
         End Get
         Set(value As String)
            ' source is written only when non-empty, unlike tText.Source, which is always written.
            SourceSpecified = Not String.IsNullOrEmpty(value)
            m_Source = value
         End Set
      End Property

      ''' <summary>
      ''' type and source are left unset, so a new Private element carries neither attribute.
      ''' </summary>
      Public Sub New()
      End Sub
   End Class


   ''' <summary>
   '''   <para>
   '''     This class represents a valid value of an enumerated data attribute.
   '''   </para>
   '''   <para>
   '''     Xml element: "EnumVal"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tEnumVal
      ''' <summary>
      '''   OrdValue (Ordinal Value).
      ''' </summary>
      <XmlAttribute("ord", DataType:="integer")>
      Public Ordinal As String

      ''' <summary>
      '''   String name associated with the enumerated value.
      ''' </summary>
      <XmlText(DataType:="normalizedString")>
      Public Value As String

      ''' <summary>
      ''' ord and the value text start empty, so both are always written, empty until assigned.
      ''' Ordinal is held as a String, so assigning it does not check that it is a number.
      ''' </summary>
      Public Sub New()
         Ordinal = String.Empty
         Value = String.Empty
      End Sub
   End Class


   ''' <summary>
   '''   This class is a base class for all classes with mixed content from other namespaces
   '''   Xml element: "Base"
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tLog
      Inherits tAnyContentFromOtherNamespace

      Public Sub New()
      End Sub
   End Class


   ''' <summary>
   '''   This class is a base class for all classes with mixed content from other namespaces
   '''   Xml element: "Base"
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tAccessControl
      Inherits tAnyContentFromOtherNamespace

      Public Sub New()
      End Sub
   End Class

   ''' <summary><para>
   ''' This element is used for pre-configuration of values for the data attribute. If not specified, the value can be
   ''' configured individually on IED level.
   ''' </para><para>
   ''' Xml element: "Val"
   ''' </para></summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tVal

      ''' <summary>
      ''' Starts at 1 but is not written, since only the setter turns on SettingGroupSpecified. A
      ''' file without sGroup reads back as 1 with the flag False.
      ''' </summary>
      Private m_SettingGroup As UInteger = 1

      ''' <summary>
      ''' XmlSerializer pairs this flag with SettingGroup by its name. While it is False, sGroup is
      ''' left out on write, and reading a file that has sGroup sets it True.
      ''' </summary>
      <XmlIgnore>
      Public SettingGroupSpecified As Boolean = False

      ''' <summary>
      '''   Value of the element.
      ''' </summary>
      <XmlText(DataType:="normalizedString")>
      Public Value As String

      ''' <summary>
      '''   Setting group number if attribute valKind has value "Setting".
      ''' </summary>
      <XmlAttribute("sGroup")>
      Public Property SettingGroup As UInteger
         Get
            Return m_SettingGroup
         End Get
         Set(value As UInteger)
            ' Any assignment marks sGroup as present, even assigning 1, the initial value. To drop
            ' the attribute again, set SettingGroupSpecified back to False after assigning.
            SettingGroupSpecified = True
            m_SettingGroup = value
         End Set
      End Property

      ''' <summary>
      ''' Value starts empty, so the element text is always present. sGroup stays out until
      ''' SettingGroup is assigned.
      ''' </summary>
      Public Sub New()
         Value = String.Empty
      End Sub
   End Class


   ''' <summary>
   '''   Xml element: "ClientLN"
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tClientLN
      ''' <summary>
      '''   Prefix of the logical node representing the report client.
      ''' </summary>
      <XmlAttribute("prefix", DataType:="normalizedString")>
      Public LogicalNodePrefix As String


      ''' <summary>
      '''   Logical node class of the reporting client logical node.
      ''' </summary>
      <XmlAttribute("lnClass")>
      Public LogicalNodeClass As String

      ''' <summary>
      '''   Instance of the logical nodes representing a report client.
      ''' </summary>
      <XmlAttribute("lnInst", DataType:="normalizedString")>
      Public LogicalNodeInstance As String

      ''' <summary>
      ''' All three are plain fields started as String.Empty, so prefix, lnClass and lnInst are
      ''' always written, empty until set.
      ''' </summary>
      Public Sub New()
         LogicalNodePrefix = String.Empty
         LogicalNodeClass = String.Empty
         LogicalNodeInstance = String.Empty
      End Sub
   End Class


   ''' <summary>
   '''   <para>
   '''     This class defines the list of Reporting and Logging trigger options as described in IEC 61850-7-2.
   '''   </para>
   '''   <para>
   '''     Xml element: "TrgOpt"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tTrgOps

      Private m_DataChange As Boolean = False

      <XmlIgnore>
      Public DataChangeSpecified As Boolean = False

      ''' <summary>
      '''   Data change in IED.
      ''' </summary>
      <XmlAttribute("dchg")>
      Public Property DataChange As Boolean
         Get
            Return m_DataChange
         End Get
         Set(value As Boolean)
            ' Every set flags dchg, so assigning False still writes dchg="false". In tDA, False is
            ' the declared default and is left out instead.
            DataChangeSpecified = True
            m_DataChange = value
         End Set
      End Property

      Private m_QualityChange As Boolean = False

      <XmlIgnore>
      Public QualityChangeSpecified As Boolean = False

      ''' <summary>
      '''   Quality change in IED.
      ''' </summary>
      <XmlAttribute("qchg")>
      Public Property QualityChange As Boolean
         Get
            Return m_QualityChange
         End Get
         Set(value As Boolean)
            ' Any assignment writes qchg, whether True or False.
            QualityChangeSpecified = True
            m_QualityChange = value
         End Set
      End Property

      Private m_DataUpdate As Boolean = False

      <XmlIgnore>
      Public DataUpdateSpecified As Boolean = False

      ''' <summary>
      '''   Data update without change.
      ''' </summary>
      <XmlAttribute("dupd")>
      Public Property DataUpdate As Boolean
         Get
            Return m_DataUpdate
         End Get
         Set(value As Boolean)
            ' Any assignment writes dupd, whether True or False.
            DataUpdateSpecified = True
            m_DataUpdate = value
         End Set
      End Property

      Private m_Period As Boolean = False

      <XmlIgnore>
      Public PeriodSpecified As Boolean = False

      ''' <summary>
      '''   Integrity periodicity.
      ''' </summary>
      <XmlAttribute("period")>
      Public Property Period As Boolean
         Get
            Return m_Period
         End Get
         Set(value As Boolean)
            ' Any assignment writes period, whether True or False.
            PeriodSpecified = True
            m_Period = value
         End Set
      End Property

      ''' <summary>
      ''' A new instance writes none of the four trigger attributes until one of them is assigned.
      ''' </summary>
      Public Sub New()
      End Sub
   End Class


   ''' <summary>
   '''   <para>
   '''     This complex type is used as the base type for identification and Naming of the IED elements like Data Type
   '''     Templates
   '''   </para>
   '''   <para>
   '''     Xml element: "IDNaming"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tEnumType))>
   <XmlInclude(GetType(tDAType))>
   <XmlInclude(GetType(tDOType))>
   <XmlInclude(GetType(tLNodeType))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tIDNaming
      Inherits tBaseElement

      ''' <summary>
      '''   Identifier of the element (unique within a name space).
      ''' </summary>
      <XmlAttribute("id", DataType:="normalizedString")>
      Public Identifier As String

      Private m_Description As String = String.Empty

      <XmlIgnore>
      Public DescriptionSpecified As Boolean = False
      ''' <summary>
      '''   Description.
      ''' </summary>
      <XmlAttribute("desc", DataType:="normalizedString")>
      Public Property Description As String
         Get
            Return m_Description
         End Get
         Set(value As String)
            ' Nothing or String.Empty keeps desc out. tUnNaming and tNaming repeat this rule for
            ' their own desc.
            DescriptionSpecified = Not String.IsNullOrEmpty(value)
            m_Description = value
         End Set
      End Property

      Protected Sub New()
         ' id is a plain field and is always written, empty until a caller sets it. Missing id in
         ' a file reads back as empty.
         Identifier = String.Empty
      End Sub
   End Class


   ''' <summary>
   '''   <para>
   '''     This element defines the content of EnumTypes.
   '''   </para>
   '''   <para>
   '''     Xml element: "EnumType"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tEnumType
      Inherits tIDNaming

      ''' <summary>
      '''   Content of the enumerated element.
      ''' </summary>
      <XmlElement("EnumVal")>
      Public EnumValues() As tEnumVal

      Public Sub New()
         MyBase.New()
      End Sub
   End Class

   ''' <summary>
   ''' This class abstracts the content of DA/BDA 
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tBDA))>
   <XmlInclude(GetType(tDA))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tAbstractDataAttribute
      Inherits tUnNaming

      ''' <summary>
      '''   Values of the DA/BDA elements.
      ''' </summary>
      <XmlElement("Val")>
      Public Values() As tVal

      ''' <summary>
      '''   Name of the DA/BDA element.
      ''' </summary>
      <XmlAttribute("name")>
      Public Name As String

      Private m_sAddr As String = String.Empty

      <XmlIgnore>
      Public sAddrSpecified As Boolean = False
      ''' <summary>
      '''   Short address according to ACSI classes (PICOM: EP1009).
      ''' </summary>
      <XmlAttribute("sAddr", DataType:="normalizedString")>
      Public Property sAddr As String
         Get
            Return m_sAddr
         End Get
         Set(value As String)
            ' sAddr is written only when non-empty.
            sAddrSpecified = Not String.IsNullOrEmpty(value)
            m_sAddr = value
         End Set
      End Property

      ''' <summary>
      '''   Basic type of this DA, can be any basic data type defined in Standard and "Enum" and "Struct".
      ''' </summary>
      <XmlAttribute("bType")>
      Public BasicType As String = String.Empty

      ''' <summary>
      ''' Starts as Setting but is not written until assigned. Assigning Setting explicitly writes
      ''' valKind="Setting".
      ''' </summary>
      Private m_ValueKind As tValKindEnum = tValKindEnum.Setting

      <XmlIgnore>
      Public ValueKindSpecified As Boolean = False
      ''' <summary>
      '''   Defines if the value must be a Setting, or can be only read.
      ''' </summary>
      <XmlAttribute("valKind")>
      Public Property ValueKind As tValKindEnum
         Get
            Return m_ValueKind
         End Get
         Set(value As tValKindEnum)
            ' Any assignment flags valKind, even one that repeats the initial value.
            ValueKindSpecified = True
            m_ValueKind = value
         End Set
      End Property

      Private m_Type As String = String.Empty

      <XmlIgnore>
      Public TypeSpecified As Boolean = False
      ''' <summary>
      '''   Reference to the name of either an EnumType or a DAType. See attribute type of DA/BDA element.
      ''' </summary>
      <XmlAttribute("type", DataType:="normalizedString")>
      Public Property Type As String
         Get
            Return m_Type
         End Get
         Set(value As String)
            ' type is written only when non-empty, so a basic-typed attribute without a referenced
            ' EnumType or DAType carries no type attribute.
            TypeSpecified = Not String.IsNullOrEmpty(value)
            m_Type = value
         End Set
      End Property

      ''' <summary>
      ''' Zero here means unset, and count is not written until it is assigned. An explicit 0 is
      ''' then written as count="0".
      ''' </summary>
      Private m_count As UInteger = 0

      <XmlIgnore>
      Public countSpecified As Boolean = False
      ''' <summary>
      '''   Number of BDA/DA/P occurrences. If attribute missing, the number of occurrences is fixed 
      '''   to 1. The count attribute can also be used for restriction of number of occurrences (→ 5.7.2.1).
      ''' </summary>
      <XmlAttribute("count")>
      Public Property count As UInteger
         Get
            Return m_count
         End Get
         Set(value As UInteger)
            ' Any assignment marks count as present, including 0.
            countSpecified = True
            m_count = value
         End Set
      End Property

      Protected Sub New()
         ' name is a plain field and is always written, empty until set. BasicType also starts
         ' empty and is always written as bType.
         Name = String.Empty
      End Sub

   End Class


   ''' <summary>
   '''   <para>
   '''     An abstract class for elements without a name but with an optional description
   '''   </para>
   '''   <para>
   '''     Xml element: "UnNaming"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tDO))>
   <XmlInclude(GetType(tAbstractDataAttribute))>
   <XmlInclude(GetType(tBDA))>
   <XmlInclude(GetType(tDA))>
   <XmlInclude(GetType(tCommunication))>
   <XmlInclude(GetType(tSCLControl))>
   <XmlInclude(GetType(tSettingControl))>
   <XmlInclude(GetType(tInputs))>
   <XmlInclude(GetType(tDAI))>
   <XmlInclude(GetType(tSDI))>
   <XmlInclude(GetType(tDOI))>
   <XmlInclude(GetType(tControlBlock))>
   <XmlInclude(GetType(tSMV))>
   <XmlInclude(GetType(tGSE))>
   <XmlInclude(GetType(tConnectedAP))>
   <XmlInclude(GetType(tRptEnabled))>
   <XmlInclude(GetType(tAnyLN))>
   <XmlInclude(GetType(tLN0))>
   <XmlInclude(GetType(tLN))>
   <XmlInclude(GetType(tLDevice))>
   <XmlInclude(GetType(tServer))>
   <XmlInclude(GetType(tTerminal))>
   <XmlInclude(GetType(tLNode))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tUnNaming
      Inherits tBaseElement

      Private m_Desc As String = String.Empty

      <XmlIgnore>
      Public DescriptionSpecified As Boolean = False
      ''' <summary>
      '''   Linguistic Description.
      ''' </summary>
      <XmlAttribute("desc", DataType:="normalizedString")>
      Public Property Description As String
         Get
            Return m_Desc
         End Get
         Set(value As String)
            ' Nothing or String.Empty keeps desc out of every element derived from tUnNaming.
            DescriptionSpecified = Not String.IsNullOrEmpty(value)
            m_Desc = value
         End Set
      End Property

      Protected Sub New()
      End Sub

   End Class


   ''' <summary>
   '''   <para>
   '''     This class defines the attributes and elements of the SCL Control element.
   '''   </para>
   '''   <para>
   '''     Xml element: "Control"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tSCLControl
      Inherits tUnNaming

   End Class

   ''' <summary>
   '''   <para>
   '''     This class defines the common attributes and elements of GOOSE and SampleValue Control Blocks within SCL.
   '''   </para>
   '''   <para>
   '''     Xml element: "ControlBlock"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tSMV))>
   <XmlInclude(GetType(tGSE))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tControlBlock
      Inherits tUnNaming

      ''' <summary>
      '''   Address of the control block.
      ''' </summary>
      <XmlArrayItem("P", IsNullable:=False)>
      Public Address() As tP

      ''' <summary>
      '''   Instance name of the logical device containing the control block.
      ''' </summary>
      <XmlAttribute("ldInst", DataType:="normalizedString")>
      Public LogicalDeviceInstance As String

      ''' <summary>
      '''   Object name of the control block.
      ''' </summary>
      <XmlAttribute("cbName", DataType:="normalizedString")>
      Public Name As String

      ''' <summary>
      ''' ldInst and cbName are plain fields, so both are always written, empty until set.
      ''' </summary>
      Protected Sub New()
         LogicalDeviceInstance = String.Empty
         Name = String.Empty
      End Sub
   End Class

   ''' <summary>
   '''   Time definitions in milliseconds
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tDurationInMilliSec
      Inherits tValueWithUnit

      Public Sub New()
      End Sub
   End Class

   ''' <summary>
   '''   <para>Defines information for IEDs which represent report clients.
   '''   </para>
   '''   <para>
   '''     Xml element: "RptEnabled"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tRptEnabled
      Inherits tUnNaming

      ''' <summary>
      '''   Maximum number of clients that this report client IED(instance in the specific IED section of the project) supports.
      ''' </summary>
      <XmlElement("ClientLN")>
      Public ClientLogicalNodes() As tClientLN

      ''' <summary>
      ''' Starts at 1, but max is written only after Maximum is assigned. A file without max reads
      ''' back as 1.
      ''' </summary>
      Private m_Maximum As UInteger = 1

      <XmlIgnore>
      Public MaximumSpecified As Boolean = False

      <XmlAttribute("max")>
      Public Property Maximum As UInteger
         Get
            Return m_Maximum
         End Get
         Set(value As UInteger)
            ' Any assignment writes max, including 1.
            MaximumSpecified = True
            m_Maximum = value
         End Set
      End Property


   End Class


   ''' <summary>
   '''   <para>This abstract class is used to generalize naming the and declaration of logical nodes.
   '''   </para>
   '''   <para>
   '''     Xml element: "AnyLN"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tLN0))>
   <XmlInclude(GetType(tLN))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tAnyLN
      Inherits tUnNaming

      ''' <summary>
      '''   Data set in this logical node.
      ''' </summary>
      <XmlElement("DataSet")>
      Public DataSets() As tDataSet

      ''' <summary>
      '''   Buffered or unbuffered report control.
      ''' </summary>
      <XmlElement("ReportControl")>
      Public ReportControls() As tReportControl


      ''' <summary>
      '''   Logging control attributes for this Logical Node.
      ''' </summary>
      <XmlElement("LogControl")>
      Public LogControls() As tLogControl

      ''' <summary>
      '''   Data object instantiated in this LN (LN0, LNi, where i >
      '''   0).
      ''' </summary>
      <XmlElement("DOI")>
      Public DOIs() As tDOI

      ''' <summary>
      '''   Inputs of this logical node.
      ''' </summary>
      <XmlElement("Inputs")>
      Public Inputs As tInputs

      ''' <summary>
      '''   The logical node type name.
      ''' </summary>
      <XmlAttribute("lnType", DataType:="normalizedString")>
      Public LogicalNodeType As String

      Protected Sub New()
         ' lnType is always written, empty until set.
         LogicalNodeType = String.Empty
      End Sub

   End Class

   ''' <summary>
   '''   This element is used for the definition of data sets. A data set consists of zero or more Functional
   '''   Constrained Data Attributes (FCDA elements).
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tDataSet
      Inherits tNaming

      ''' <summary>
      '''   Array of pointers to data attributes defined in an instantiated data.
      ''' </summary>
      <XmlElement("FCDA")>
      Public FCDAs() As tFCDA
   End Class

   ''' <summary>
   '''   <para>
   '''     An abstract class for naming purposes
   '''   </para>
   '''   <para>
   '''     Xml element: "Naming"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tSDO))>
   <XmlInclude(GetType(tSubNetwork))>
   <XmlInclude(GetType(tControl))>
   <XmlInclude(GetType(tControlWithIEDName))>
   <XmlInclude(GetType(tSampledValueControl))>
   <XmlInclude(GetType(tGSEControl))>
   <XmlInclude(GetType(tControlWithTriggerOpt))>
   <XmlInclude(GetType(tLogControl))>
   <XmlInclude(GetType(tReportControl))>
   <XmlInclude(GetType(tDataSet))>
   <XmlInclude(GetType(tAccessPoint))>
   <XmlInclude(GetType(tIED))>
   <XmlInclude(GetType(tLNodeContainer))>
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
   Public MustInherit Class tNaming
      Inherits tBaseElement

      ''' <summary>
      '''   Object name of an instance: Data Object / Data Set /
      '''   Substation / etc.
      ''' </summary>
      <XmlAttribute("name", DataType:="normalizedString")>
      Public Name As String

      Private m_Desc As String = String.Empty

      <XmlIgnore>
      Public DescriptionSpecified As Boolean = False
      ''' <summary>
      '''   Linguistic Description.
      ''' </summary>
      <XmlAttribute("desc", DataType:="normalizedString")>
      Public Property Description As String
         Get
            Return m_Desc
         End Get
         Set(value As String)
            ' Nothing or String.Empty keeps desc out of the element.
            DescriptionSpecified = Not String.IsNullOrEmpty(value)
            m_Desc = value
         End Set
      End Property

      Protected Sub New()
         ' name is always written, empty until set.
         Name = String.Empty
      End Sub

   End Class


   ''' <summary>
   ''' This is an base class for all Control elements, which represent the possibility for the retrieval
   ''' of IED data.
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tControlWithIEDName))>
   <XmlInclude(GetType(tSampledValueControl))>
   <XmlInclude(GetType(tGSEControl))>
   <XmlInclude(GetType(tControlWithTriggerOpt))>
   <XmlInclude(GetType(tLogControl))>
   <XmlInclude(GetType(tReportControl))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tControl
      Inherits tNaming


      Private m_DataSetName As String = String.Empty

      <XmlIgnore>
      Public DataSetNameSpecified As Boolean = False
      ''' <summary>
      '''   Name of the referenced data set.
      ''' </summary>
      <XmlAttribute("datSet", DataType:="normalizedString")>
      Public Property DataSetName As String
         Get
            Return m_DataSetName
         End Get
         Set(value As String)
            m_DataSetName = value
            ' The flag follows the stored value. Nothing or String.Empty leaves datSet out, so a
            ' control without a data set writes no datSet attribute.
            DataSetNameSpecified = Not String.IsNullOrEmpty(value)
         End Set
      End Property

      ''' <summary>
      ''' A new control starts with no data set name and the flag False.
      ''' </summary>
      Protected Sub New()
      End Sub
   End Class

End Namespace
