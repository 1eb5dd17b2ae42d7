' Defines classes that map the SCL XML vocabulary onto objects for System.Xml.Serialization. The
' serializer fills them from XML and writes them back out. XML attributes become property-backed
' private fields and child elements become typed properties or arrays, and most classes extend
' base types such as tUnNaming, tPowerSystemResource or tServiceYesNo to inherit shared members.
' Optional attributes are paired with a read-only Boolean "Specified" property, which
' XmlSerializer consults to decide whether to write the attribute. Each such flag can change only
' through its main property's setter, so both deserializing and code assignment mark an attribute
' as present. Some attributes name the SCL namespace and others name none, and the serializer
' binds each to a matching qualified or unqualified attribute, so that argument must not be
' changed casually.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1
  ''' <summary>
  ''' Holds one functionally constrained data reference as a flat set of attributes. It has no base
  ''' class, so every member it serializes is declared here.
  ''' </summary>
  Public Class tFCDA
    Private p_attribute_ldInst As String
    ''' <summary>
    ''' Starts as an empty string with no Specified flag, so a new instance writes prefix="" even
    ''' when Prefix is never assigned. Setting it to Nothing drops the attribute instead.
    ''' </summary>
    Private p_attribute_prefix As String = ""
    Private p_attribute_lnClass As String
    Private p_attribute_lnInst As String
    ''' <summary>
    ''' Derived from the assigned string, not set by assignment alone; see the LnInst setter.
    ''' </summary>
    Private p_attribute_lnInst_specified As Boolean = False
    Private p_attribute_doName As String
    Private p_attribute_daName As String
    Private p_attribute_daName_specified As Boolean = False
    Private p_attribute_fc As tFCEnum
    Private p_attribute_ix As UInteger
    Private p_attribute_ix_specified As Boolean = False
        
    ''' <summary>
    ''' ldInst has no Specified companion, so it is written whenever it is not Nothing and omitted
    ''' while Nothing.
    ''' </summary>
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
        
    ''' <summary>
    ''' lnInst is optional; its presence in the output follows LnInstSpecified, not whether the
    ''' field is Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LnInst() As String
      Get
        Return Me.p_attribute_lnInst
      End Get
      Set
        Me.p_attribute_lnInst = value
        ' An empty or Nothing value clears the flag, so the attribute disappears. For example,
        ' LnInst = "1" sets the flag True, and a later LnInst = "" sets it False, so no lnInst
        ' attribute is written.
        Me.p_attribute_lnInst_specified = Not String.IsNullOrEmpty(value)
      End Set
    End Property
        
    ''' <summary>
    ''' The serializer's presence flag for lnInst. XmlIgnore keeps it from becoming an attribute of
    ''' its own, and being read-only means only the LnInst setter can change it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property LnInstSpecified() As Boolean
      Get
        Return Me.p_attribute_lnInst_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("doName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property DoName() As String
      Get
        Return Me.p_attribute_doName
      End Get
      Set
        Me.p_attribute_doName = value
      End Set
    End Property
        
    ''' <summary>
    ''' daName is optional and follows the same string rule as lnInst.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("daName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property DaName() As String
      Get
        Return Me.p_attribute_daName
      End Get
      Set
        Me.p_attribute_daName = value
        ' As with LnInst, "" or Nothing marks the attribute absent, and any non-empty name marks
        ' it present.
        Me.p_attribute_daName_specified = Not String.IsNullOrEmpty(value)
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property DaNameSpecified() As Boolean
      Get
        Return Me.p_attribute_daName_specified
      End Get
    End Property
        
    ''' <summary>
    ''' Fc has no Specified companion, so the enum value is written on every serialization, even
    ''' when it was never assigned.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("fc", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Fc() As tFCEnum
      Get
        Return Me.p_attribute_fc
      End Get
      Set
        Me.p_attribute_fc = value
      End Set
    End Property
        
    ''' <summary>
    ''' Unlike the other attributes here, ix has no namespace argument, so it binds to an
    ''' unqualified ix attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("ix")>  _
    Public Property Ix() As UInteger
      Get
        Return Me.p_attribute_ix
      End Get
      Set
        Me.p_attribute_ix = value
        ' The flag is set on every assignment and never reset. Ix = 0 therefore still produces
        ' ix="0", and once set, the attribute cannot be suppressed again on the same instance.
        Me.p_attribute_ix_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property IxSpecified() As Boolean
      Get
        Return Me.p_attribute_ix_specified
      End Get
    End Property
        
  End Class
    
  ''' <summary>
  ''' Adds three optional Boolean attributes to the members inherited from tServiceYesNo. Each has a
  ''' default value plus a presence flag.
  ''' </summary>
  Public Class tFileHandling
    Inherits tServiceYesNo
        
    ''' <summary>
    ''' Defaults are mms True and ftp and ftps False. Without assignment, none of the three is
    ''' written, because every flag starts False.
    ''' </summary>
    Private p_attribute_mms As Boolean = True
    Private p_attribute_mms_specified As Boolean = False
    Private p_attribute_ftp As Boolean = False
    Private p_attribute_ftp_specified As Boolean = False
    Private p_attribute_ftps As Boolean = False
    Private p_attribute_ftps_specified As Boolean = False
        
    <System.Xml.Serialization.XmlAttributeAttribute("mms")>  _
    Public Property Mms() As Boolean
      Get
        Return Me.p_attribute_mms
      End Get
      Set
        Me.p_attribute_mms = value
        ' Assigning the default still counts as specified. Mms = True leaves the value unchanged
        ' but flips the flag, so mms="true" is written from then on.
        Me.p_attribute_mms_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property MmsSpecified() As Boolean
      Get
        Return Me.p_attribute_mms_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("ftp")>  _
    Public Property Ftp() As Boolean
      Get
        Return Me.p_attribute_ftp
      End Get
      Set
        Me.p_attribute_ftp = value
        ' Same rule as Mms: any assignment, even False, makes ftp appear in the output.
        Me.p_attribute_ftp_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property FtpSpecified() As Boolean
      Get
        Return Me.p_attribute_ftp_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("ftps")>  _
    Public Property Ftps() As Boolean
      Get
        Return Me.p_attribute_ftps
      End Get
      Set
        Me.p_attribute_ftps = value
        ' Same rule as Mms: any assignment, even False, makes ftps appear in the output.
        Me.p_attribute_ftps_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property FtpsSpecified() As Boolean
      Get
        Return Me.p_attribute_ftps_specified
      End Get
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tPowerSystemResource with an unqualified type attribute and three repeating
  ''' child-element lists. This nests sub-functions and equipment beneath a function.
  ''' </summary>
  Public Class tFunction
    Inherits tPowerSystemResource
        
    Private p_attribute_type As String
    Private p_element_subfunction() As tSubFunction
    Private p_element_generalequipment() As tGeneralEquipment
    Private p_element_conductingequipment() As tConductingEquipment
        
    ''' <summary>
    ''' No namespace argument, so this binds to an unqualified type attribute. It has no Specified
    ''' flag, so it is written whenever it is not Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("type")>  _
    Public Property Type() As String
      Get
        Return Me.p_attribute_type
      End Get
      Set
        Me.p_attribute_type = value
      End Set
    End Property
        
    ''' <summary>
    ''' An array with XmlElementAttribute serializes as a run of sibling SubFunction elements with
    ''' no wrapper element. A Nothing array writes none, and after reading XML that has no
    ''' SubFunction children the array stays Nothing rather than empty, so callers must test for
    ''' Nothing before looping.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SubFunction", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SubFunction() As tSubFunction()
      Get
        Return Me.p_element_subfunction
      End Get
      Set
        Me.p_element_subfunction = value
      End Set
    End Property
        
    ''' <summary>
    ''' Repeated GeneralEquipment children, handled the same way as the SubFunction array, including
    ''' being Nothing when absent.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GeneralEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property GeneralEquipment() As tGeneralEquipment()
      Get
        Return Me.p_element_generalequipment
      End Get
      Set
        Me.p_element_generalequipment = value
      End Set
    End Property
        
    ''' <summary>
    ''' Repeated ConductingEquipment children, again Nothing when none were read.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ConductingEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConductingEquipment() As tConductingEquipment()
      Get
        Return Me.p_element_conductingequipment
      End Get
      Set
        Me.p_element_conductingequipment = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tEquipment with a qualified type attribute and a repeating list of EqFunction
  ''' children.
  ''' </summary>
  Public Class tGeneralEquipment
    Inherits tEquipment
        
    Private p_attribute_type As String
    Private p_element_eqfunction() As tEqFunction
        
    <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Type() As String
      Get
        Return Me.p_attribute_type
      End Get
      Set
        Me.p_attribute_type = value
      End Set
    End Property
        
    ''' <summary>
    ''' Flat sequence of EqFunction elements, left as Nothing when the source has none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("EqFunction", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property EqFunction() As tEqFunction()
      Get
        Return Me.p_element_eqfunction
      End Get
      Set
        Me.p_element_eqfunction = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Abstract base that gives derived containers, such as tLine below, shared GeneralEquipment and
  ''' Function child lists. Because XmlSerializer writes base-class members before derived ones,
  ''' these children precede the derived class's own elements in the output.
  ''' </summary>
  Public MustInherit Class tGeneralEquipmentContainer
    Inherits tPowerSystemResource
        
    Private p_element_generalequipment() As tGeneralEquipment
    Private p_element_function() As tFunction
        
    <System.Xml.Serialization.XmlElementAttribute("GeneralEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property GeneralEquipment() As tGeneralEquipment()
      Get
        Return Me.p_element_generalequipment
      End Get
      Set
        Me.p_element_generalequipment = value
      End Set
    End Property
        
    ''' <summary>
    ''' Function is a Visual Basic keyword, so the property uses another identifier while the
    ''' XmlElementAttribute keeps the XML element name Function. Renaming the property does not
    ''' change the XML as long as the attribute stays.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Function", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property sFunction() As tFunction()
      Get
        Return Me.p_element_function
      End Get
      Set
        Me.p_element_function = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Adds one optional Boolean attribute to the members inherited from tServiceWithMax.
  ''' </summary>
  Public Class tGOOSEcapabilities
    Inherits tServiceWithMax
        
    Private p_attribute_fixedOffs As Boolean = False
    Private p_attribute_fixedOffs_specified As Boolean = False
        
    <System.Xml.Serialization.XmlAttributeAttribute("fixedOffs")>  _
    Public Property FixedOffs() As Boolean
      Get
        Return Me.p_attribute_fixedOffs
      End Get
      Set
        Me.p_attribute_fixedOffs = value
        ' Any assignment, including False, sets the flag, so fixedOffs is written from then on.
        ' While it stays unassigned, the attribute is omitted and readers see the default False.
        Me.p_attribute_fixedOffs_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property FixedOffsSpecified() As Boolean
      Get
        Return Me.p_attribute_fixedOffs_specified
      End Get
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tControlBlock with MinTime and MaxTime child elements of type tDurationInMilliSec.
  ''' </summary>
  Public Class tGSE
    Inherits tControlBlock
        
    Private p_element_mintime As tDurationInMilliSec
    Private p_element_maxtime As tDurationInMilliSec
        
    ''' <summary>
    ''' Neither time has a Specified companion, so whether an element is written depends only on the
    ''' property's own value.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("MinTime", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property MinTime() As tDurationInMilliSec
      Get
        Return Me.p_element_mintime
      End Get
      Set
        Me.p_element_mintime = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlElementAttribute("MaxTime", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property MaxTime() As tDurationInMilliSec
      Get
        Return Me.p_element_maxtime
      End Get
      Set
        Me.p_element_maxtime = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tControlWithIEDName with optional attributes, each tracked by a presence flag, and a
  ''' single Protocol child.
  ''' </summary>
  Public Class tGSEControl
    Inherits tControlWithIEDName
        
    ''' <summary>
    ''' Defaults to GOOSE but is written only after an assignment. XML that lacks the attribute
    ''' therefore reads back as GOOSE with TypeSpecified False.
    ''' </summary>
    Private p_attribute_type As tGSEControlTypeEnum = tGSEControlTypeEnum.GOOSE
    Private p_attribute_type_specified As Boolean = False
    ''' <summary>
    ''' appID has no Specified flag and is written whenever it is not Nothing.
    ''' </summary>
    Private p_attribute_appID As String
    Private p_attribute_fixedOffs As Boolean = False
    Private p_attribute_fixedOffs_specified As Boolean = False
    ''' <summary>
    ''' Defaults to None, with the same assign-to-mark-present rule as Type.
    ''' </summary>
    Private p_attribute_securityEnable As tPredefinedTypeOfSecurityEnum = tPredefinedTypeOfSecurityEnum.None
    Private p_attribute_securityEnable_specified As Boolean = False
    Private p_element_protocol As tProtocol

        
    <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Type() As tGSEControlTypeEnum
      Get
        Return Me.p_attribute_type
      End Get
      Set
        Me.p_attribute_type = value
        Me.p_attribute_type_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property TypeSpecified() As Boolean
      Get
        Return Me.p_attribute_type_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("appID", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property AppID() As String
      Get
        Return Me.p_attribute_appID
      End Get
      Set
        Me.p_attribute_appID = value
      End Set
    End Property
        
    ''' <summary>
    ''' Unlike Type and SecurityEnable, fixedOffs is unqualified.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("fixedOffs")>  _
    Public Property FixedOffs() As Boolean
      Get
        Return Me.p_attribute_fixedOffs
      End Get
      Set
        Me.p_attribute_fixedOffs = value
        ' Setting FixedOffs = False still marks it specified, so fixedOffs="false" is then
        ' written.
        Me.p_attribute_fixedOffs_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property FixedOffsSpecified() As Boolean
      Get
        Return Me.p_attribute_fixedOffs_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("securityEnable", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SecurityEnable() As tPredefinedTypeOfSecurityEnum
      Get
        Return Me.p_attribute_securityEnable
      End Get
      Set
        Me.p_attribute_securityEnable = value
        Me.p_attribute_securityEnable_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property SecurityEnableSpecified() As Boolean
      Get
        Return Me.p_attribute_securityEnable_specified
      End Get
    End Property
        
    ''' <summary>
    ''' A single optional child. It has no Specified companion, so it is written whenever it is not
    ''' Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Protocol", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Protocol() As tProtocol
      Get
        Return Me.p_element_protocol
      End Get
      Set
        Me.p_element_protocol = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tServiceSettings with two optional enum attributes that both default to Fix.
  ''' </summary>
  Public Class tGSESettings
    Inherits tServiceSettings
        
    Private p_attribute_appID As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_appID_specified As Boolean = False
    Private p_attribute_dataLabel As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_dataLabel_specified As Boolean = False
        
    <System.Xml.Serialization.XmlAttributeAttribute("appID", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property AppID() As tServiceSettingsEnum
      Get
        Return Me.p_attribute_appID
      End Get
      Set
        Me.p_attribute_appID = value
        ' The flag goes True on any assignment, even Fix, so appID="Fix"-style output appears once
        ' the property is set in code or read from XML.
        Me.p_attribute_appID_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property AppIDSpecified() As Boolean
      Get
        Return Me.p_attribute_appID_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("dataLabel", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property DataLabel() As tServiceSettingsEnum
      Get
        Return Me.p_attribute_dataLabel
      End Get
      Set
        Me.p_attribute_dataLabel = value
        ' Same presence rule as AppID, applied to dataLabel.
        Me.p_attribute_dataLabel_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property DataLabelSpecified() As Boolean
      Get
        Return Me.p_attribute_dataLabel_specified
      End Get
    End Property
        
  End Class
    
  ''' <summary>
  ''' Carries header identification attributes plus optional Text and History children. It has no
  ''' base class.
  ''' </summary>
  Public Class tHeader
    ''' <summary>
    ''' id, version and toolID have no Specified flag; each is written when not Nothing and omitted
    ''' when Nothing.
    ''' </summary>
    Private p_attribute_id As String
    Private p_attribute_version As String
    ''' <summary>
    ''' Initialised to "", so revision is written as revision="" even when never assigned.
    ''' </summary>
    Private p_attribute_revision As String = ""
    Private p_attribute_toolID As String
    ''' <summary>
    ''' Defaults to IEDName and is written only once NameStructure has been assigned.
    ''' </summary>
    Private p_attribute_nameStructure As nameStructure = nameStructure.IEDName
    Private p_attribute_nameStructure_specified As Boolean = False
    Private p_element_text As tText
    Private p_element_history As History
        
    <System.Xml.Serialization.XmlAttributeAttribute("id")>  _
    Public Property Id() As String
      Get
        Return Me.p_attribute_id
      End Get
      Set
        Me.p_attribute_id = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("version")>  _
    Public Property Version() As String
      Get
        Return Me.p_attribute_version
      End Get
      Set
        Me.p_attribute_version = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("revision")>  _
    Public Property Revision() As String
      Get
        Return Me.p_attribute_revision
      End Get
      Set
        Me.p_attribute_revision = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("toolID")>  _
    Public Property ToolID() As String
      Get
        Return Me.p_attribute_toolID
      End Get
      Set
        Me.p_attribute_toolID = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("nameStructure")>  _
    Public Property NameStructure() As nameStructure
      Get
        Return Me.p_attribute_nameStructure
      End Get
      Set
        Me.p_attribute_nameStructure = value
        ' Any assignment marks the attribute present, including assigning IEDName again.
        Me.p_attribute_nameStructure_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property NameStructureSpecified() As Boolean
      Get
        Return Me.p_attribute_nameStructure_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlElementAttribute("Text", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Text() As tText
      Get
        Return Me.p_element_text
      End Get
      Set
        Me.p_element_text = value
      End Set
    End Property
        
    ''' <summary>
    ''' A single optional History child. The property has the same name as its type, History.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("History", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property History() As History
      Get
        Return Me.p_element_history
      End Get
      Set
        Me.p_element_history = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tAnyContentFromOtherNamespace with six unqualified string attributes. None has a
  ''' Specified flag, so each is written exactly when its value is not Nothing.
  ''' </summary>
  Public Class tHitem
    Inherits tAnyContentFromOtherNamespace
        
    Private p_attribute_version As String
    Private p_attribute_revision As String
    Private p_attribute_when As String
    Private p_attribute_who As String
    Private p_attribute_what As String
    Private p_attribute_why As String
        
    <System.Xml.Serialization.XmlAttributeAttribute("version")>  _
    Public Property Version() As String
      Get
        Return Me.p_attribute_version
      End Get
      Set
        Me.p_attribute_version = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("revision")>  _
    Public Property Revision() As String
      Get
        Return Me.p_attribute_revision
      End Get
      Set
        Me.p_attribute_revision = value
      End Set
    End Property
        
    ''' <summary>
    ''' When is a Visual Basic keyword, hence the brackets. The XML attribute name comes from the
    ''' XmlAttributeAttribute argument, not the identifier.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("when")>  _
    Public Property [When]() As String
      Get
        Return Me.p_attribute_when
      End Get
      Set
        Me.p_attribute_when = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("who")>  _
    Public Property Who() As String
      Get
        Return Me.p_attribute_who
      End Get
      Set
        Me.p_attribute_who = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("what")>  _
    Public Property What() As String
      Get
        Return Me.p_attribute_what
      End Get
      Set
        Me.p_attribute_what = value
      End Set
    End Property
        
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
    
  ''' <summary>
  ''' Abstract base adding a qualified id attribute and an optional desc attribute to tBaseElement.
  ''' tLNodeType in this file derives from it.
  ''' </summary>
  Public MustInherit Class tIDNaming
    Inherits tBaseElement
        
    Private p_attribute_id As String
    ''' <summary>
    ''' Starts as "", but the flag starts False, so desc is left out until it is assigned.
    ''' </summary>
    Private p_attribute_desc As String = ""
    Private p_attribute_desc_specified As Boolean = False
        
    <System.Xml.Serialization.XmlAttributeAttribute("id", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Id() As String
      Get
        Return Me.p_attribute_id
      End Get
      Set
        Me.p_attribute_id = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("desc")>  _
    Public Property Desc() As String
      Get
        Return Me.p_attribute_desc
      End Get
      Set
        Me.p_attribute_desc = value
        ' Unlike the string rule in tFCDA, any assignment sets the flag. Desc = "" therefore
        ' writes desc="", and assigning Nothing leaves the flag True.
        Me.p_attribute_desc_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property DescSpecified() As Boolean
      Get
        Return Me.p_attribute_desc_specified
      End Get
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tUnNaming with identification attributes and three children: one optional Services
  ''' element and repeating AccessPoint and KDC lists.
  ''' </summary>
  Public Class tIED
    Inherits tUnNaming
        
    Private p_attribute_name As String
    Private p_attribute_type As String
    Private p_attribute_manufacturer As String
    Private p_attribute_configVersion As String
    Private p_attribute_originalSclVersion As String
    Private p_attribute_originalSclRevision As String
    ''' <summary>
    ''' Defaults to full and is written only after EngRight has been assigned or read from XML.
    ''' </summary>
    Private p_attribute_engRight As tRightEnum = tRightEnum.full
    Private p_attribute_engRight_specified As Boolean = False
    ''' <summary>
    ''' The plain string attributes name, type, manufacturer, configVersion, the two original-SCL
    ''' attributes and owner have no presence flags. Each is omitted while it is Nothing.
    ''' </summary>
    Private p_attribute_owner As String
    Private p_element_services As tServices
    Private p_element_accesspoint() As tAccessPoint
    Private p_element_kdc() As tKDC
        
    <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Name() As String
      Get
        Return Me.p_attribute_name
      End Get
      Set
        Me.p_attribute_name = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("type")>  _
    Public Property Type() As String
      Get
        Return Me.p_attribute_type
      End Get
      Set
        Me.p_attribute_type = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("manufacturer")>  _
    Public Property Manufacturer() As String
      Get
        Return Me.p_attribute_manufacturer
      End Get
      Set
        Me.p_attribute_manufacturer = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("configVersion")>  _
    Public Property ConfigVersion() As String
      Get
        Return Me.p_attribute_configVersion
      End Get
      Set
        Me.p_attribute_configVersion = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("originalSclVersion", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property OriginalSclVersion() As String
      Get
        Return Me.p_attribute_originalSclVersion
      End Get
      Set
        Me.p_attribute_originalSclVersion = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("originalSclRevision", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property OriginalSclRevision() As String
      Get
        Return Me.p_attribute_originalSclRevision
      End Get
      Set
        Me.p_attribute_originalSclRevision = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("engRight", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property EngRight() As tRightEnum
      Get
        Return Me.p_attribute_engRight
      End Get
      Set
        Me.p_attribute_engRight = value
        Me.p_attribute_engRight_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property EngRightSpecified() As Boolean
      Get
        Return Me.p_attribute_engRight_specified
      End Get
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("owner")>  _
    Public Property Owner() As String
      Get
        Return Me.p_attribute_owner
      End Get
      Set
        Me.p_attribute_owner = value
      End Set
    End Property
        
    ''' <summary>
    ''' A single optional child, omitted when Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Services", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Services() As tServices
      Get
        Return Me.p_element_services
      End Get
      Set
        Me.p_element_services = value
      End Set
    End Property
        
    ''' <summary>
    ''' Flat sequence of AccessPoint elements, Nothing when the IED has none.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("AccessPoint", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property AccessPoint() As tAccessPoint()
      Get
        Return Me.p_element_accesspoint
      End Get
      Set
        Me.p_element_accesspoint = value
      End Set
    End Property
        
    ''' <summary>
    ''' Each tKDC item becomes one KDC element carrying iedName and apName.
    ''' </summary>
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
    
  ''' <summary>
  ''' Extends tUnNaming with nothing but a repeating list of ExtRef children, which is Nothing when
  ''' none were read.
  ''' </summary>
  Public Class tInputs
    Inherits tUnNaming
        
    Private p_element_extref() As tExtRef
        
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
    
  ''' <summary>
  ''' A standalone pair of qualified string attributes with no base class and no child elements.
  ''' </summary>
  Public Class tKDC
    Private p_attribute_iedName As String
    Private p_attribute_apName As String
        
    <System.Xml.Serialization.XmlAttributeAttribute("iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property IedName() As String
      Get
        Return Me.p_attribute_iedName
      End Get
      Set
        Me.p_attribute_iedName = value
      End Set
    End Property
        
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
    
  ''' <summary>
  ''' Extends tUnNaming with inst and ldName attributes, one LN0 child, a repeating list of LN
  ''' children and an optional AccessControl child.
  ''' </summary>
  Public Class tLDevice
    Inherits tUnNaming
        
    Private p_attribute_inst As String
    Private p_attribute_ldName As String
    Private p_element_ln0 As tLN0
    Private p_element_ln() As tLN
    Private p_element_accesscontrol As tAccessControl
        
    <System.Xml.Serialization.XmlAttributeAttribute("inst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Inst() As String
      Get
        Return Me.p_attribute_inst
      End Get
      Set
        Me.p_attribute_inst = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlAttributeAttribute("ldName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LdName() As String
      Get
        Return Me.p_attribute_ldName
      End Get
      Set
        Me.p_attribute_ldName = value
      End Set
    End Property
        
    ''' <summary>
    ''' LN0 is a single element, while LN is an array. A second LN0 in the input cannot be held by
    ''' this property.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("LN0", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LN0() As tLN0
      Get
        Return Me.p_element_ln0
      End Get
      Set
        Me.p_element_ln0 = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlElementAttribute("LN", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LN() As tLN()
      Get
        Return Me.p_element_ln
      End Get
      Set
        Me.p_element_ln = value
      End Set
    End Property
        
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
    
  ''' <summary>
  ''' Derives from tGeneralEquipmentContainer, so a line carries the inherited GeneralEquipment and
  ''' Function lists, written first, followed by its own ConductingEquipment and ConnectivityNode
  ''' lists.
  ''' </summary>
  Public Class tLine
    Inherits tGeneralEquipmentContainer
        
    Private p_attribute_type As String
    Private p_element_conductingequipment() As tConductingEquipment
    Private p_element_connectivitynode() As tConnectivityNode
        
    ''' <summary>
    ''' Qualified type attribute with no Specified flag, written whenever it is not Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Type() As String
      Get
        Return Me.p_attribute_type
      End Get
      Set
        Me.p_attribute_type = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlElementAttribute("ConductingEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConductingEquipment() As tConductingEquipment()
      Get
        Return Me.p_element_conductingequipment
      End Get
      Set
        Me.p_element_conductingequipment = value
      End Set
    End Property
        
    ''' <summary>
    ''' Flat sequence of ConnectivityNode elements, Nothing when absent.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("ConnectivityNode", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConnectivityNode() As tConnectivityNode()
      Get
        Return Me.p_element_connectivitynode
      End Get
      Set
        Me.p_element_connectivitynode = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tAnyLN with an optional prefix plus lnClass and inst, all bound to qualified
  ''' attributes.
  ''' </summary>
  Public Class tLN
    Inherits tAnyLN
        
    ''' <summary>
    ''' Starts as "" with its flag False, so prefix is omitted until assigned. Compare tLNode, where
    ''' prefix has no flag and is always written.
    ''' </summary>
    Private p_attribute_prefix As String = ""
    Private p_attribute_prefix_specified As Boolean = False
    Private p_attribute_lnClass As String
    Private p_attribute_inst As String
        
    <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Prefix() As String
      Get
        Return Me.p_attribute_prefix
      End Get
      Set
        Me.p_attribute_prefix = value
        ' The flag is set on every assignment, so Prefix = "" writes prefix="" and Prefix =
        ' Nothing still counts as specified.
        Me.p_attribute_prefix_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property PrefixSpecified() As Boolean
      Get
        Return Me.p_attribute_prefix_specified
      End Get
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
    
  ''' <summary>
  ''' Extends tAnyLN with lnClass and inst attributes and the control-block children GSEControl,
  ''' SampledValueControl and SettingControl.
  ''' </summary>
  Public Class tLN0
    Inherits tAnyLN
        
    Private p_attribute_lnClass As String
    Private p_attribute_inst As String
    Private p_element_gsecontrol() As tGSEControl
    Private p_element_sampledvaluecontrol() As tSampledValueControl
    Private p_element_settingcontrol As tSettingControl
        
    <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property LnClass() As String
      Get
        Return Me.p_attribute_lnClass
      End Get
      Set
        Me.p_attribute_lnClass = value
      End Set
    End Property
        
    ''' <summary>
    ''' Here inst binds to an unqualified attribute, while tLN.Inst binds to the namespace-qualified
    ''' form.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("inst")>  _
    Public Property Inst() As String
      Get
        Return Me.p_attribute_inst
      End Get
      Set
        Me.p_attribute_inst = value
      End Set
    End Property
        
    ''' <summary>
    ''' Each tGSEControl becomes one GSEControl sibling element, with no wrapper. The array is
    ''' Nothing when none are present.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("GSEControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property GSEControl() As tGSEControl()
      Get
        Return Me.p_element_gsecontrol
      End Get
      Set
        Me.p_element_gsecontrol = value
      End Set
    End Property
        
    <System.Xml.Serialization.XmlElementAttribute("SampledValueControl", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SampledValueControl() As tSampledValueControl()
      Get
        Return Me.p_element_sampledvaluecontrol
      End Get
      Set
        Me.p_element_sampledvaluecontrol = value
      End Set
    End Property
        
    ''' <summary>
    ''' Only one SettingControl is held, unlike the two control arrays beside it.
    ''' </summary>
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
    
  ''' <summary>
  ''' Extends tUnNaming with six string attributes and no presence flags. Non-Nothing initial values
  ''' mean several attributes are written even when never assigned.
  ''' </summary>
  Public Class tLNode
    Inherits tUnNaming
        
    ''' <summary>
    ''' Initial values are written as-is. For example, a fresh tLNode produces iedName="None"
    ''' ldInst="" prefix="" lnInst="", while lnClass and lnType, which start as Nothing, are
    ''' omitted.
    ''' </summary>
    Private p_attribute_iedName As String = "None"
    Private p_attribute_ldInst As String = ""
    Private p_attribute_prefix As String = ""
    Private p_attribute_lnClass As String
    Private p_attribute_lnInst As String = ""
    Private p_attribute_lnType As String
        
    <System.Xml.Serialization.XmlAttributeAttribute("iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property IedName() As String
      Get
        Return Me.p_attribute_iedName
      End Get
      Set
        Me.p_attribute_iedName = value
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
    
  ''' <summary>
  ''' Abstract base over tNaming that contributes one repeating LNode child list to every derived
  ''' container.
  ''' </summary>
  Public MustInherit Class tLNodeContainer
    Inherits tNaming
        
    Private p_element_lnode() As tLNode
        
    ''' <summary>
    ''' Flat LNode sequence, Nothing when a container has none.
    ''' </summary>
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
    
  ''' <summary>
  ''' Extends tIDNaming, inheriting id and desc, with an optional iedType, an lnClass attribute and
  ''' a repeating list of DO children.
  ''' </summary>
  Public Class tLNodeType
    Inherits tIDNaming
        
    Private p_attribute_iedType As String = ""
    Private p_attribute_iedType_specified As Boolean = False
    Private p_attribute_lnClass As String
    Private p_element_do() As tDO
        
    <System.Xml.Serialization.XmlAttributeAttribute("iedType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property IedType() As String
      Get
        Return Me.p_attribute_iedType
      End Get
      Set
        Me.p_attribute_iedType = value
        ' Any assignment, including "", sets the flag, so iedType is written once it has been set.
        Me.p_attribute_iedType_specified = True
      End Set
    End Property
        
    <System.Xml.Serialization.XmlIgnore()>  _
    Public ReadOnly Property IedTypeSpecified() As Boolean
      Get
        Return Me.p_attribute_iedType_specified
      End Get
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
        
    ''' <summary>
    ''' DO is a Visual Basic keyword, hence the brackets. Each tDO item is serialized as one DO
    ''' element.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("DO", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property [DO]() As tDO()
      Get
        Return Me.p_element_do
      End Get
      Set
        Me.p_element_do = value
      End Set
    End Property
        
  End Class
    
  ''' <summary>
  ''' Extends tUnNaming with a single qualified name attribute, written whenever Name is not
  ''' Nothing.
  ''' </summary>
  Public Class tLog
    Inherits tUnNaming
        
    Private p_attribute_name As String
        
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
End Namespace
