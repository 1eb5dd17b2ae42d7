' Defines part of an SCL configuration model as plain classes that XmlSerializer maps to and from
' XML: GSE controls and settings, the header and its history items, IEDs, logical devices and
' nodes, logs, log settings, naming bases and communication address values. Each class keeps one
' private field per XML attribute or child element and exposes it through a property whose
' serialization attribute fixes the XML name and, for most members, the SCL namespace. An optional
' attribute that has a default pairs its value field with a Boolean flag. The constructor sets the
' default and clears the flag, and only the property setter raises it, so a value assigned in code
' or read from XML is what marks the attribute as present. Read-only properties ending in
' Specified expose those flags under XmlSerializer's naming convention, while abstract bases
' supply the shared name, id and desc attributes to derived types.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
   '''<remarks/>
   Public Class tGSEControl
      Inherits tControlWithIEDName
      
      ''' <summary>
      ''' Holds the GSE control type, which the constructor sets to GOOSE; while the paired flag is
      ''' False this value sits in memory but is treated as absent from the XML.
      ''' </summary>
      Private p_attribute_type As tGSEControlTypeEnum
      
      ''' <summary>
      ''' Raised only by the Type setter and never lowered again in this class. Assigning GOOSE
      ''' explicitly therefore still marks the attribute as present, even though it equals the
      ''' default.
      ''' </summary>
      Private p_attribute_type_specified As Boolean
      
      ''' <summary>
      ''' Has no default and no flag. XmlSerializer omits an attribute whose value is Nothing, so
      ''' appID appears in the output exactly when this string has been set to something other than
      ''' Nothing.
      ''' </summary>
      Private p_attribute_appID As String
      
      ''' <summary>
      ''' Starts False. The separate flag below is what lets a caller tell an explicit false from an
      ''' unset attribute, which a Boolean alone cannot express.
      ''' </summary>
      Private p_attribute_fixedOffs As Boolean
      
      Private p_attribute_fixedOffs_specified As Boolean
      
      ''' <summary>
      ''' Defaults to None in the constructor, and the flag below keeps that default from being
      ''' emitted until SecurityEnable is assigned.
      ''' </summary>
      Private p_attribute_securityEnable As tPredefinedTypeOfSecurityEnum
      
      Private p_attribute_securityEnable_specified As Boolean
      
      ''' <summary>
      ''' Holds the child element exactly as it was assigned, with no copy and no validation. A
      ''' value of Nothing leaves the Protocol element out of the output.
      ''' </summary>
      Private p_element_protocol As Protocol
      
      Public Sub New()
         ' Runs the base constructor first so that inherited defaults are in place before this
         ' class sets its own fields.
         MyBase.New()
         ' Each default below is written together with a cleared flag. A freshly built control
         ' therefore serializes without inventing type, fixedOffs or securityEnable attributes
         ' that the caller never set.
         Me.p_attribute_type = tGSEControlTypeEnum.GOOSE
         Me.p_attribute_type_specified = False
         Me.p_attribute_fixedOffs = False
         Me.p_attribute_fixedOffs_specified = False
         Me.p_attribute_securityEnable = tPredefinedTypeOfSecurityEnum.None
         Me.p_attribute_securityEnable_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Type() As tGSEControlTypeEnum
         Get
            Return Me.p_attribute_type
         End Get
         Set
            ' The value is stored first and the flag is raised on the next line on every
            ' assignment, including the one XmlSerializer makes while reading, so a type attribute
            ' found in the input counts as specified.
            Me.p_attribute_type = value
            Me.p_attribute_type_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property TypeSpecified() As Boolean
         Get
            ' XmlIgnore keeps this flag out of the XML itself. Under the Specified-suffix
            ' convention it is the companion that decides whether Type is written, and because it
            ' is read-only it can only become True through the Type setter.
            Return Me.p_attribute_type_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("appID", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property AppID() As String
         Get
            Return Me.p_attribute_appID
         End Get
         Set
            Me.p_attribute_appID = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("fixedOffs")>  _
      Public Property FixedOffs() As Boolean
         Get
            ' Unlike type, appID and securityEnable, the fixedOffs attribute is declared without a
            ' Namespace argument, so XmlSerializer reads and writes it unqualified.
            Return Me.p_attribute_fixedOffs
         End Get
         Set
            Me.p_attribute_fixedOffs = value
            ' Raised on any assignment, so setting FixedOffs to False still makes the attribute
            ' appear with an explicit false value.
            Me.p_attribute_fixedOffs_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property FixedOffsSpecified() As Boolean
         Get
            ' Reports whether FixedOffs was ever assigned; there is no member that resets it, so
            ' clearing the attribute again requires a new instance.
            Return Me.p_attribute_fixedOffs_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("securityEnable", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property SecurityEnable() As tPredefinedTypeOfSecurityEnum
         Get
            Return Me.p_attribute_securityEnable
         End Get
         Set
            ' Like the other flagged setters, this assignment cannot be undone through the public
            ' surface: once SecurityEnable is set, the attribute stays marked as present.
            Me.p_attribute_securityEnable = value
            Me.p_attribute_securityEnable_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property SecurityEnableSpecified() As Boolean
         Get
            ' Read-only companion to SecurityEnable that follows the Specified-suffix convention
            ' and is excluded from the XML by XmlIgnore.
            Return Me.p_attribute_securityEnable_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("Protocol", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Protocol() As Protocol
         Get
            Return Me.p_element_protocol
         End Get
         Set
            ' Replaces the child reference outright; any Protocol object that was assigned earlier
            ' is simply dropped from this control.
            Me.p_element_protocol = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tGSESettings
      Inherits tServiceSettings
      
      ''' <summary>
      ''' Holds the appID setting of type tServiceSettingsEnum. The constructor sets it to Fix, and
      ''' the flag below keeps that default out of the output.
      ''' </summary>
      Private p_attribute_appID As tServiceSettingsEnum
      
      Private p_attribute_appID_specified As Boolean
      
      ''' <summary>
      ''' Holds the dataLabel setting, with the same Fix default and flag pairing as appID.
      ''' </summary>
      Private p_attribute_dataLabel As tServiceSettingsEnum
      
      Private p_attribute_dataLabel_specified As Boolean
      
      Public Sub New()
         ' The base settings constructor runs before these defaults are applied, so values from
         ' tServiceSettings are already set when appID and dataLabel receive Fix.
         MyBase.New()
         Me.p_attribute_appID = tServiceSettingsEnum.Fix
         Me.p_attribute_appID_specified = False
         Me.p_attribute_dataLabel = tServiceSettingsEnum.Fix
         Me.p_attribute_dataLabel_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("appID", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property AppID() As tServiceSettingsEnum
         Get
            Return Me.p_attribute_appID
         End Get
         Set
            Me.p_attribute_appID = value
            ' Marks appID as present on every assignment, so writing Fix explicitly makes the
            ' attribute appear even though Fix is also the default.
            Me.p_attribute_appID_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property AppIDSpecified() As Boolean
         Get
            ' Exposes the appID flag under the Specified-suffix name that XmlSerializer looks for;
            ' XmlIgnore keeps the flag itself out of the XML.
            Return Me.p_attribute_appID_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("dataLabel", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property DataLabel() As tServiceSettingsEnum
         Get
            Return Me.p_attribute_dataLabel
         End Get
         Set
            Me.p_attribute_dataLabel = value
            ' Marks dataLabel as present on every assignment, mirroring AppID; the two flags are
            ' independent of each other.
            Me.p_attribute_dataLabel_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property DataLabelSpecified() As Boolean
         Get
            ' Read-only companion to DataLabel; it can only turn True through the DataLabel
            ' setter.
            Return Me.p_attribute_dataLabel_specified
         End Get
      End Property
   End Class
   
   '''<remarks/>
   Public Class tHeader
      
      ''' <summary>
      ''' tHeader declares no base class, so MyBase.New in the constructor reaches Object. Id and
      ''' the other plain string attributes start as Nothing and are omitted until assigned.
      ''' </summary>
      Private p_attribute_id As String
      
      Private p_attribute_version As String
      
      Private p_attribute_revision As String
      
      Private p_attribute_toolID As String
      
      ''' <summary>
      ''' Holds the nameStructure value. It defaults to IEDName, and the flag below keeps that
      ''' default from being written.
      ''' </summary>
      Private p_attribute_nameStructure As nameStructure
      
      Private p_attribute_nameStructure_specified As Boolean
      
      ''' <summary>
      ''' Holds the optional Text child element; Nothing means no Text element is emitted.
      ''' </summary>
      Private p_element_text As tText
      
      Private p_element_history As History
      
      Public Sub New()
         MyBase.New()
         ' Revision has no Specified flag and starts as an empty string rather than Nothing. A new
         ' header therefore writes the revision attribute with an empty value unless the caller
         ' replaces it with Nothing.
         Me.p_attribute_revision = ""
         ' Only nameStructure is guarded by a flag. Version, toolID and id have no defaults and
         ' depend solely on being non-Nothing to appear.
         Me.p_attribute_nameStructure = nameStructure.IEDName
         Me.p_attribute_nameStructure_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("id")>  _
      Public Property Id() As String
         Get
            ' The id attribute here is declared without a namespace, whereas the Text and History
            ' child elements are placed in the SCL namespace.
            Return Me.p_attribute_id
         End Get
         Set
            Me.p_attribute_id = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("version")>  _
      Public Property Version() As String
         Get
            Return Me.p_attribute_version
         End Get
         Set
            Me.p_attribute_version = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("revision")>  _
      Public Property Revision() As String
         Get
            Return Me.p_attribute_revision
         End Get
         Set
            Me.p_attribute_revision = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("toolID")>  _
      Public Property ToolID() As String
         Get
            Return Me.p_attribute_toolID
         End Get
         Set
            Me.p_attribute_toolID = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("nameStructure")>  _
      Public Property NameStructure() As nameStructure
         Get
            Return Me.p_attribute_nameStructure
         End Get
         Set
            Me.p_attribute_nameStructure = value
            ' Raising the flag on every assignment means NameStructure written from code or read
            ' from XML becomes part of the next serialization.
            Me.p_attribute_nameStructure_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property NameStructureSpecified() As Boolean
         Get
            ' Read-only flag for NameStructure, excluded from XML by XmlIgnore and consulted
            ' through the Specified-suffix convention.
            Return Me.p_attribute_nameStructure_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("Text", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Text() As tText
         Get
            Return Me.p_element_text
         End Get
         Set
            Me.p_element_text = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("History", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property History() As History
         Get
            Return Me.p_element_history
         End Get
         Set
            ' Stores the History child by reference; changes made later to that object are visible
            ' through this header.
            Me.p_element_history = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tHitem
      Inherits tAnyContentFromOtherNamespace
      
      ''' <summary>
      ''' All six history attributes are plain strings with no defaults and no flags. Each one is
      ''' emitted only when it is not Nothing, and none of them is parsed or checked here, so the
      ''' when value keeps whatever text form it had.
      ''' </summary>
      Private p_attribute_version As String
      
      Private p_attribute_revision As String
      
      Private p_attribute_when As String
      
      Private p_attribute_who As String
      
      Private p_attribute_what As String
      
      Private p_attribute_why As String
      
      Public Sub New()
         ' The constructor only chains to tAnyContentFromOtherNamespace; every attribute of a new
         ' item starts as Nothing.
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("version")>  _
      Public Property Version() As String
         Get
            Return Me.p_attribute_version
         End Get
         Set
            Me.p_attribute_version = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("revision")>  _
      Public Property Revision() As String
         Get
            Return Me.p_attribute_revision
         End Get
         Set
            Me.p_attribute_revision = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("when")>  _
      Public Property [When]() As String
         Get
            ' The property is declared with brackets as [When] because When is a Visual Basic
            ' keyword; the XML attribute name remains when.
            Return Me.p_attribute_when
         End Get
         Set
            Me.p_attribute_when = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("who")>  _
      Public Property Who() As String
         Get
            Return Me.p_attribute_who
         End Get
         Set
            Me.p_attribute_who = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("what")>  _
      Public Property What() As String
         Get
            Return Me.p_attribute_what
         End Get
         Set
            Me.p_attribute_what = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("why")>  _
      Public Property Why() As String
         Get
            Return Me.p_attribute_why
         End Get
         Set
            Me.p_attribute_why = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public MustInherit Class tIDNaming
      Inherits tBaseElement
      
      ''' <summary>
      ''' Abstract base that supplies an id and a desc attribute. The Protected constructor means it
      ''' is only ever built as part of a derived type such as tLNodeType.
      ''' </summary>
      Private p_attribute_id As String
      
      Private p_attribute_desc As String
      
      ''' <summary>
      ''' Tracks whether Desc was assigned, which lets an explicit empty description be told apart
      ''' from the empty-string default.
      ''' </summary>
      Private p_attribute_desc_specified As Boolean
      
      Protected Sub New()
         MyBase.New()
         ' Desc starts as an empty string with its flag cleared. The empty default is therefore
         ' not written, but assigning an empty string afterwards does emit desc.
         Me.p_attribute_desc = ""
         Me.p_attribute_desc_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("id", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Id() As String
         Get
            Return Me.p_attribute_id
         End Get
         Set
            ' The id attribute is namespace-qualified, while desc below is declared without a
            ' namespace.
            Me.p_attribute_id = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("desc")>  _
      Public Property Desc() As String
         Get
            Return Me.p_attribute_desc
         End Get
         Set
            Me.p_attribute_desc = value
            ' Marks desc as present on every assignment, including when the new value is Nothing.
            Me.p_attribute_desc_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property DescSpecified() As Boolean
         Get
            Return Me.p_attribute_desc_specified
         End Get
      End Property
   End Class
   
   '''<remarks/>
   Public Class tIED
      Inherits tUnNaming
      
      ''' <summary>
      ''' The IED name, type, manufacturer, configVersion and owner are plain strings without
      ''' defaults; each appears in the XML only when it is not Nothing.
      ''' </summary>
      Private p_attribute_name As String
      
      Private p_attribute_type As String
      
      Private p_attribute_manufacturer As String
      
      Private p_attribute_configVersion As String
      
      ''' <summary>
      ''' originalSclVersion and originalSclRevision are namespace-qualified, whereas type,
      ''' manufacturer, configVersion and owner are declared without a namespace.
      ''' </summary>
      Private p_attribute_originalSclVersion As String
      
      Private p_attribute_originalSclRevision As String
      
      ''' <summary>
      ''' Holds the engRight value. The constructor sets it to full, and the flag below keeps that
      ''' default out of the output until EngRight is assigned.
      ''' </summary>
      Private p_attribute_engRight As tRightEnum
      
      Private p_attribute_engRight_specified As Boolean
      
      Private p_attribute_owner As String
      
      Private p_element_services As tServices
      
      ''' <summary>
      ''' Holds the access points as an array rather than a list. With XmlElement on an array,
      ''' XmlSerializer writes one AccessPoint element per entry directly under the IED, with no
      ''' wrapper element.
      ''' </summary>
      Private p_element_accesspoint As tAccessPoint()
      
      ''' <summary>
      ''' Repeated KDC children are stored the same way as the access points, one array entry per
      ''' element.
      ''' </summary>
      Private p_element_kdc As tKDC()
      
      Public Sub New()
         MyBase.New()
         Me.p_attribute_engRight = tRightEnum.full
         Me.p_attribute_engRight_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Name() As String
         Get
            Return Me.p_attribute_name
         End Get
         Set
            Me.p_attribute_name = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("type")>  _
      Public Property Type() As String
         Get
            Return Me.p_attribute_type
         End Get
         Set
            Me.p_attribute_type = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("manufacturer")>  _
      Public Property Manufacturer() As String
         Get
            Return Me.p_attribute_manufacturer
         End Get
         Set
            Me.p_attribute_manufacturer = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("configVersion")>  _
      Public Property ConfigVersion() As String
         Get
            Return Me.p_attribute_configVersion
         End Get
         Set
            Me.p_attribute_configVersion = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("originalSclVersion", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property OriginalSclVersion() As String
         Get
            Return Me.p_attribute_originalSclVersion
         End Get
         Set
            Me.p_attribute_originalSclVersion = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("originalSclRevision", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property OriginalSclRevision() As String
         Get
            Return Me.p_attribute_originalSclRevision
         End Get
         Set
            Me.p_attribute_originalSclRevision = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("engRight", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property EngRight() As tRightEnum
         Get
            Return Me.p_attribute_engRight
         End Get
         Set
            Me.p_attribute_engRight = value
            ' Raises the flag on every assignment, so assigning full explicitly still writes the
            ' engRight attribute.
            Me.p_attribute_engRight_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property EngRightSpecified() As Boolean
         Get
            ' Read-only companion to EngRight under the Specified-suffix convention.
            Return Me.p_attribute_engRight_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("owner")>  _
      Public Property Owner() As String
         Get
            Return Me.p_attribute_owner
         End Get
         Set
            Me.p_attribute_owner = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("Services", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Services() As tServices
         Get
            Return Me.p_element_services
         End Get
         Set
            Me.p_element_services = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("AccessPoint", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property AccessPoint() As tAccessPoint()
         Get
            Return Me.p_element_accesspoint
         End Get
         Set
            ' The array is stored as given, without a copy. A caller that keeps the array and
            ' changes its elements later changes this IED as well.
            Me.p_element_accesspoint = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("KDC", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property KDC() As tKDC()
         Get
            Return Me.p_element_kdc
         End Get
         Set
            Me.p_element_kdc = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tInputs
      Inherits tUnNaming
      
      ''' <summary>
      ''' Holds the ExtRef entries as an array; each entry becomes its own ExtRef element inside
      ''' Inputs, and Nothing writes no ExtRef elements.
      ''' </summary>
      Private p_element_extref As tExtRef()
      
      Public Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("ExtRef", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property ExtRef() As tExtRef()
         Get
            Return Me.p_element_extref
         End Get
         Set
            Me.p_element_extref = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tKDC
      
      ''' <summary>
      ''' Pairs an IED name with an access point name. Neither field has a default, and tKDC
      ''' declares no base class.
      ''' </summary>
      Private p_attribute_iedName As String
      
      Private p_attribute_apName As String
      
      Public Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property IedName() As String
         Get
            Return Me.p_attribute_iedName
         End Get
         Set
            Me.p_attribute_iedName = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("apName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property ApName() As String
         Get
            Return Me.p_attribute_apName
         End Get
         Set
            Me.p_attribute_apName = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLDevice
      Inherits tUnNaming
      
      ''' <summary>
      ''' Holds the device inst and ldName attributes, both strings with no defaults; ldName is
      ''' omitted whenever it is Nothing.
      ''' </summary>
      Private p_attribute_inst As String
      
      Private p_attribute_ldName As String
      
      ''' <summary>
      ''' Holds a single LN0 child, while the LN field below holds a repeated sequence of tLN
      ''' elements.
      ''' </summary>
      Private p_element_ln0 As tLN0
      
      Private p_element_ln As tLN()
      
      ''' <summary>
      ''' Holds an optional AccessControl child; Nothing leaves it out of the XML.
      ''' </summary>
      Private p_element_accesscontrol As tAccessControl
      
      Public Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("inst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Inst() As String
         Get
            Return Me.p_attribute_inst
         End Get
         Set
            Me.p_attribute_inst = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("ldName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LdName() As String
         Get
            Return Me.p_attribute_ldName
         End Get
         Set
            Me.p_attribute_ldName = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("LN0", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LN0() As tLN0
         Get
            Return Me.p_element_ln0
         End Get
         Set
            Me.p_element_ln0 = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("LN", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LN() As tLN()
         Get
            Return Me.p_element_ln
         End Get
         Set
            ' Replaces the whole LN array. There is no add or remove member, so growing the list
            ' means building a new array and assigning it here.
            Me.p_element_ln = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("AccessControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property AccessControl() As tAccessControl
         Get
            Return Me.p_element_accesscontrol
         End Get
         Set
            Me.p_element_accesscontrol = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLN
      Inherits tAnyLN
      
      ''' <summary>
      ''' Holds the prefix value, which defaults to an empty string with its flag cleared. Although
      ''' the default is not Nothing, the flag keeps the prefix attribute out of the output until
      ''' Prefix is assigned.
      ''' </summary>
      Private p_attribute_prefix As String
      
      Private p_attribute_prefix_specified As Boolean
      
      ''' <summary>
      ''' lnClass and inst carry no defaults or flags, so they are written only when non-Nothing.
      ''' </summary>
      Private p_attribute_lnClass As String
      
      Private p_attribute_inst As String
      
      Public Sub New()
         MyBase.New()
         Me.p_attribute_prefix = ""
         Me.p_attribute_prefix_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Prefix() As String
         Get
            Return Me.p_attribute_prefix
         End Get
         Set
            Me.p_attribute_prefix = value
            ' Marks prefix as present on every assignment; setting an empty string explicitly
            ' therefore writes prefix with an empty value.
            Me.p_attribute_prefix_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property PrefixSpecified() As Boolean
         Get
            ' Read-only companion to Prefix, excluded from XML by XmlIgnore.
            Return Me.p_attribute_prefix_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnClass() As String
         Get
            Return Me.p_attribute_lnClass
         End Get
         Set
            Me.p_attribute_lnClass = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("inst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Inst() As String
         Get
            Return Me.p_attribute_inst
         End Get
         Set
            Me.p_attribute_inst = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLN0
      Inherits tAnyLN
      
      ''' <summary>
      ''' LN0 repeats the lnClass and inst attributes of tLN but has no prefix. Its inst attribute
      ''' is declared without a namespace, whereas lnClass is namespace-qualified.
      ''' </summary>
      Private p_attribute_lnClass As String
      
      Private p_attribute_inst As String
      
      ''' <summary>
      ''' Holds the GSE controls as an array of tGSEControl; each entry is written as a separate
      ''' GSEControl element.
      ''' </summary>
      Private p_element_gsecontrol As tGSEControl()
      
      Private p_element_sampledvaluecontrol As tSampledValueControl()
      
      ''' <summary>
      ''' Holds a single optional SettingControl child, unlike the repeated GSE and sampled-value
      ''' controls.
      ''' </summary>
      Private p_element_settingcontrol As tSettingControl
      
      Public Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnClass() As String
         Get
            Return Me.p_attribute_lnClass
         End Get
         Set
            Me.p_attribute_lnClass = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("inst")>  _
      Public Property Inst() As String
         Get
            Return Me.p_attribute_inst
         End Get
         Set
            Me.p_attribute_inst = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("GSEControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property GSEControl() As tGSEControl()
         Get
            Return Me.p_element_gsecontrol
         End Get
         Set
            Me.p_element_gsecontrol = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("SampledValueControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property SampledValueControl() As tSampledValueControl()
         Get
            Return Me.p_element_sampledvaluecontrol
         End Get
         Set
            Me.p_element_sampledvaluecontrol = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("SettingControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property SettingControl() As tSettingControl
         Get
            Return Me.p_element_settingcontrol
         End Get
         Set
            Me.p_element_settingcontrol = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLNode
      Inherits tUnNaming
      
      ''' <summary>
      ''' iedName is the one attribute with a non-empty default. The constructor sets it to the
      ''' literal string None, and since there is no flag, that text is written unless the caller
      ''' replaces it.
      ''' </summary>
      Private p_attribute_iedName As String
      
      ''' <summary>
      ''' ldInst, prefix and lnInst default to empty strings with no flags. Because they are not
      ''' Nothing, XmlSerializer writes them as empty attributes on a fresh node.
      ''' </summary>
      Private p_attribute_ldInst As String
      
      Private p_attribute_prefix As String
      
      Private p_attribute_lnClass As String
      
      Private p_attribute_lnInst As String
      
      ''' <summary>
      ''' lnClass and lnType are left as Nothing by the constructor and are therefore omitted until
      ''' they are assigned.
      ''' </summary>
      Private p_attribute_lnType As String
      
      Public Sub New()
         MyBase.New()
         ' These defaults are plain field writes with no flags to pair with. Unlike the flagged
         ' classes, a tLNode always emits these four attributes unless a caller sets them to
         ' Nothing.
         Me.p_attribute_iedName = "None"
         Me.p_attribute_ldInst = ""
         Me.p_attribute_prefix = ""
         Me.p_attribute_lnInst = ""
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property IedName() As String
         Get
            Return Me.p_attribute_iedName
         End Get
         Set
            Me.p_attribute_iedName = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LdInst() As String
         Get
            Return Me.p_attribute_ldInst
         End Get
         Set
            Me.p_attribute_ldInst = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Prefix() As String
         Get
            Return Me.p_attribute_prefix
         End Get
         Set
            Me.p_attribute_prefix = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnClass() As String
         Get
            Return Me.p_attribute_lnClass
         End Get
         Set
            Me.p_attribute_lnClass = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnInst() As String
         Get
            Return Me.p_attribute_lnInst
         End Get
         Set
            Me.p_attribute_lnInst = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnType() As String
         Get
            Return Me.p_attribute_lnType
         End Get
         Set
            Me.p_attribute_lnType = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public MustInherit Class tLNodeContainer
      Inherits tNaming
      
      ''' <summary>
      ''' Abstract base whose only addition to tNaming is the repeated LNode child list. Derived
      ''' containers such as tPowerSystemResource inherit name, desc and LNode together.
      ''' </summary>
      Private p_element_lnode As tLNode()
      
      Protected Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("LNode", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LNode() As tLNode()
         Get
            Return Me.p_element_lnode
         End Get
         Set
            Me.p_element_lnode = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLNodeType
      Inherits tIDNaming
      
      ''' <summary>
      ''' Holds the iedType value, which defaults to an empty string with its flag cleared, so the
      ''' attribute stays absent until IedType is assigned.
      ''' </summary>
      Private p_attribute_iedType As String
      
      Private p_attribute_iedType_specified As Boolean
      
      Private p_attribute_lnClass As String
      
      ''' <summary>
      ''' Holds the DO children as an array; each entry becomes its own DO element.
      ''' </summary>
      Private p_element_do As tDO()
      
      Public Sub New()
         MyBase.New()
         Me.p_attribute_iedType = ""
         Me.p_attribute_iedType_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("iedType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property IedType() As String
         Get
            Return Me.p_attribute_iedType
         End Get
         Set
            Me.p_attribute_iedType = value
            ' Raises the flag on every assignment, so an explicitly empty iedType is written.
            Me.p_attribute_iedType_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property IedTypeSpecified() As Boolean
         Get
            ' Read-only companion to IedType under the Specified-suffix convention.
            Return Me.p_attribute_iedType_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnClass() As String
         Get
            Return Me.p_attribute_lnClass
         End Get
         Set
            Me.p_attribute_lnClass = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("DO", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property [DO]() As tDO()
         Get
            ' The property is declared with brackets as [DO] because Do is a Visual Basic keyword;
            ' the XML element name stays DO.
            Return Me.p_element_do
         End Get
         Set
            Me.p_element_do = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLog
      Inherits tUnNaming
      
      ''' <summary>
      ''' tLog holds only a name attribute; name and desc handling comes from tUnNaming, not from
      ''' this class.
      ''' </summary>
      Private p_attribute_name As String
      
      Public Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Name() As String
         Get
            Return Me.p_attribute_name
         End Get
         Set
            Me.p_attribute_name = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLogControl
      Inherits tControlWithTriggerOpt
      
      ''' <summary>
      ''' ldInst, lnInst and logName have no defaults and are emitted only when not Nothing.
      ''' </summary>
      Private p_attribute_ldInst As String
      
      ''' <summary>
      ''' prefix and lnClass get unflagged defaults in the constructor, so both are written on a
      ''' fresh control: prefix as an empty attribute and lnClass as LLN0.
      ''' </summary>
      Private p_attribute_prefix As String
      
      Private p_attribute_lnClass As String
      
      Private p_attribute_lnInst As String
      
      Private p_attribute_logName As String
      
      ''' <summary>
      ''' logEna and reasonCode both default to True; their flags let the serializer skip those
      ''' defaults while still writing an explicit True or False once either property is assigned.
      ''' </summary>
      Private p_attribute_logEna As Boolean
      
      Private p_attribute_logEna_specified As Boolean
      
      Private p_attribute_reasonCode As Boolean
      
      Private p_attribute_reasonCode_specified As Boolean
      
      ''' <summary>
      ''' Holds bufTime as an unsigned 32-bit value, so it ranges from 0 to 4294967295 and a
      ''' negative number cannot be stored. It starts at 0, with a flag that keeps that default out
      ''' of the XML.
      ''' </summary>
      Private p_attribute_bufTime As UInteger
      
      Private p_attribute_bufTime_specified As Boolean
      
      Public Sub New()
         MyBase.New()
         Me.p_attribute_prefix = ""
         ' The lnClass default is set by a plain field write, so it is not tracked by any
         ' Specified flag.
         Me.p_attribute_lnClass = "LLN0"
         Me.p_attribute_logEna = True
         Me.p_attribute_logEna_specified = False
         Me.p_attribute_reasonCode = True
         Me.p_attribute_reasonCode_specified = False
         ' The 0UI literal matches the UInteger field type exactly, so no conversion is needed
         ' even though Option Strict is Off.
         Me.p_attribute_bufTime = 0UI
         Me.p_attribute_bufTime_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LdInst() As String
         Get
            Return Me.p_attribute_ldInst
         End Get
         Set
            Me.p_attribute_ldInst = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Prefix() As String
         Get
            Return Me.p_attribute_prefix
         End Get
         Set
            Me.p_attribute_prefix = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnClass() As String
         Get
            Return Me.p_attribute_lnClass
         End Get
         Set
            Me.p_attribute_lnClass = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LnInst() As String
         Get
            Return Me.p_attribute_lnInst
         End Get
         Set
            Me.p_attribute_lnInst = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("logName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LogName() As String
         Get
            Return Me.p_attribute_logName
         End Get
         Set
            Me.p_attribute_logName = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("logEna")>  _
      Public Property LogEna() As Boolean
         Get
            Return Me.p_attribute_logEna
         End Get
         Set
            Me.p_attribute_logEna = value
            ' The flag is raised even when the assigned value equals the True default, which makes
            ' logEna="true" appear in the output.
            Me.p_attribute_logEna_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property LogEnaSpecified() As Boolean
         Get
            Return Me.p_attribute_logEna_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("reasonCode")>  _
      Public Property ReasonCode() As Boolean
         Get
            Return Me.p_attribute_reasonCode
         End Get
         Set
            Me.p_attribute_reasonCode = value
            ' Raises the reasonCode flag on every assignment, independently of logEna.
            Me.p_attribute_reasonCode_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property ReasonCodeSpecified() As Boolean
         Get
            Return Me.p_attribute_reasonCode_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("bufTime")>  _
      Public Property BufTime() As UInteger
         Get
            Return Me.p_attribute_bufTime
         End Get
         Set
            Me.p_attribute_bufTime = value
            ' Raises the flag on any assignment; setting BufTime to 0 therefore writes bufTime
            ' with a value of 0 instead of omitting it.
            Me.p_attribute_bufTime_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property BufTimeSpecified() As Boolean
         Get
            ' Read-only companion to BufTime; there is no way to clear it once it is set.
            Return Me.p_attribute_bufTime_specified
         End Get
      End Property
   End Class
   
   '''<remarks/>
   Public Class tLogSettings
      Inherits tServiceSettings
      
      ''' <summary>
      ''' logEna, trgOps and intgPd all default to Fix, each with its own flag, so none of the three
      ''' appears in the XML until it is explicitly assigned.
      ''' </summary>
      Private p_attribute_logEna As tServiceSettingsEnum
      
      Private p_attribute_logEna_specified As Boolean
      
      Private p_attribute_trgOps As tServiceSettingsEnum
      
      Private p_attribute_trgOps_specified As Boolean
      
      Private p_attribute_intgPd As tServiceSettingsEnum
      
      Private p_attribute_intgPd_specified As Boolean
      
      Public Sub New()
         ' The base settings constructor runs first, and then the three defaults are applied in
         ' pairs of value and cleared flag.
         MyBase.New()
         Me.p_attribute_logEna = tServiceSettingsEnum.Fix
         Me.p_attribute_logEna_specified = False
         Me.p_attribute_trgOps = tServiceSettingsEnum.Fix
         Me.p_attribute_trgOps_specified = False
         Me.p_attribute_intgPd = tServiceSettingsEnum.Fix
         Me.p_attribute_intgPd_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("logEna", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property LogEna() As tServiceSettingsEnum
         Get
            Return Me.p_attribute_logEna
         End Get
         Set
            Me.p_attribute_logEna = value
            ' Marks logEna as present; each of the three settings is tracked independently.
            Me.p_attribute_logEna_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property LogEnaSpecified() As Boolean
         Get
            Return Me.p_attribute_logEna_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("trgOps", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property TrgOps() As tServiceSettingsEnum
         Get
            Return Me.p_attribute_trgOps
         End Get
         Set
            Me.p_attribute_trgOps = value
            ' Marks trgOps as present on every assignment, including an assignment of Fix.
            Me.p_attribute_trgOps_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property TrgOpsSpecified() As Boolean
         Get
            Return Me.p_attribute_trgOps_specified
         End Get
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("intgPd", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property IntgPd() As tServiceSettingsEnum
         Get
            Return Me.p_attribute_intgPd
         End Get
         Set
            Me.p_attribute_intgPd = value
            ' Marks intgPd as present on every assignment, including an assignment of Fix.
            Me.p_attribute_intgPd_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property IntgPdSpecified() As Boolean
         Get
            Return Me.p_attribute_intgPd_specified
         End Get
      End Property
   End Class
   
   '''<remarks/>
   Public MustInherit Class tNaming
      Inherits tBaseElement
      
      ''' <summary>
      ''' Abstract base that supplies the name and desc attributes. Name has no default, so a
      ''' derived object without a name omits the attribute.
      ''' </summary>
      Private p_attribute_name As String
      
      Private p_attribute_desc As String
      
      Private p_attribute_desc_specified As Boolean
      
      Protected Sub New()
         MyBase.New()
         ' Desc starts as an empty string with its flag cleared, following the same pattern as
         ' tIDNaming, so the empty default is never written.
         Me.p_attribute_desc = ""
         Me.p_attribute_desc_specified = False
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Name() As String
         Get
            Return Me.p_attribute_name
         End Get
         Set
            Me.p_attribute_name = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("desc")>  _
      Public Property Desc() As String
         Get
            Return Me.p_attribute_desc
         End Get
         Set
            Me.p_attribute_desc = value
            ' Marks desc as present on every assignment, so even Nothing or an empty string
            ' assigned later counts as specified.
            Me.p_attribute_desc_specified = True
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlIgnoreAttribute()>  _
      Public ReadOnly Property DescSpecified() As Boolean
         Get
            ' Read-only companion to Desc under the Specified-suffix convention; XmlIgnore keeps
            ' it out of the XML.
            Return Me.p_attribute_desc_specified
         End Get
      End Property
   End Class
   
   '''<remarks/>
   <System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IP)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IP_SUBNET)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IP_GATEWAY)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IPbase)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_DNSName)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IPv6FlowLabel)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_NSAP)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_TSEL)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_SSEL)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_PSEL)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AP_Title)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AP_Invoke)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AE_Qualifier)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AE_Invoke)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_MAC_Address)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_APPID)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_VLAN_PRIORITY)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_VLAN_ID)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_SNTP_Port)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_MMS_Port)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_Port)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IPv6ClassOfTraffic)),  _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_C37_118_IP_Port))>  _
   Public Class tP
      Inherits tPAddr
      
      ''' <summary>
      ''' The XmlInclude list on this class registers the derived address types with XmlSerializer.
      ''' Without those registrations, serializing a member declared as tP that holds one of them
      ''' would fail, and with them the subtype is written via xsi:type.
      ''' </summary>
      Private p_attribute_type As String
      
      Public Sub New()
         ' tP adds only the type attribute to tPAddr; the address text itself is held in the
         ' inherited Value property.
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Type() As String
         Get
            Return Me.p_attribute_type
         End Get
         Set
            Me.p_attribute_type = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tPAddr
      
      ''' <summary>
      ''' Holds the address as the element's text content rather than as an attribute or child
      ''' element.
      ''' </summary>
      Private p_value As String
      
      Public Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlTextAttribute()>  _
      Public Property Value() As String
         Get
            ' XmlText maps this property to the character data between the element's tags. A value
            ' of Nothing yields an element with no text.
            Return Me.p_value
         End Get
         Set
            Me.p_value = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public Class tPhysConn
      Inherits tUnNaming
      
      ''' <summary>
      ''' The type attribute is a plain string without a default, and the P entries below are held
      ''' in an array of tP_PhysConn.
      ''' </summary>
      Private p_attribute_type As String
      
      Private p_element_p As tP_PhysConn()
      
      Public Sub New()
         MyBase.New()
      End Sub
      
      '''<remarks/>
      <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property Type() As String
         Get
            Return Me.p_attribute_type
         End Get
         Set
            Me.p_attribute_type = value
         End Set
      End Property
      
      '''<remarks/>
      <System.Xml.Serialization.XmlElementAttribute("P", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
      Public Property P() As tP_PhysConn()
         Get
            ' Returns the stored array itself, so changes made to its elements through this
            ' reference change the connection in place.
            Return Me.p_element_p
         End Get
         Set
            Me.p_element_p = value
         End Set
      End Property
   End Class
   
   '''<remarks/>
   Public MustInherit Class tPowerSystemResource
      Inherits tLNodeContainer
      
      ''' <summary>
      ''' Abstract type that adds no members of its own; name, desc and the LNode list all come from
      ''' tLNodeContainer and tNaming.
      ''' </summary>
      Protected Sub New()
         MyBase.New()
      End Sub
   End Class
   
End Namespace
