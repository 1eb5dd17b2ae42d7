' Maps an XML configuration document onto plain .NET objects that XmlSerializer fills in when
' reading and walks when writing. Each class keeps its state in private fields behind public
' properties, and the serialization attributes bind each property to one of four things: an XML
' attribute, a repeated or single child element, the element's text, or a catch-all collection.
' Optional value-type attributes pair their field with a private flag that the setter raises and a
' read-only XxxSpecified property. This lets an attribute that was never assigned be left out on
' output, while one that was assigned, even to its default, is written. Abstract bases gather the
' members shared by several concrete classes. No member validates values or resolves the string
' references between objects, such as IED, device and type names.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1

    ''' <summary>
    ''' Abstract shape of a data attribute definition, layered on the members inherited from
    ''' tUnNaming. tBDA adds nothing, so its entire XML form comes from this class and its base.
    ''' </summary>
    Public MustInherit Class tAbstractDataAttribute
        Inherits tUnNaming
        Private p_attribute_name As String

        Private p_attribute_sAddr As String

        Private p_attribute_bType As String

        ''' <summary>
        ''' Starts at Set, so a freshly built or freshly read object reports ValKind = Set even when
        ''' the document had no valKind attribute. Only ValKindSpecified tells the two cases apart.
        ''' </summary>
        Private p_attribute_valKind As tValKindEnum = tValKindEnum.Set

        Private p_attribute_type As String

        ''' <summary>
        ''' Held as text with a default of "0". Nothing here parses it, so a non-numeric count read
        ''' from a document passes through unchanged, and callers that need a number must convert it
        ''' themselves.
        ''' </summary>
        Private p_attribute_count As String = "0"

        Private p_attribute_valImport As Boolean = False

        Private p_element_val() As tVal

        ''' <summary>
        ''' Because a Namespace is given, XmlSerializer treats this as a namespace-qualified
        ''' attribute. An attribute in the document binds to Name only if its namespace matches; an
        ''' unqualified name="..." does not.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("name", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Name() As String
            Get
                Return Me.p_attribute_name
            End Get
            Set
                Me.p_attribute_name = value
            End Set
        End Property

        ''' <summary>
        ''' No Namespace is given here, so sAddr binds to an unqualified attribute. Within this one
        ''' class, attributes therefore follow two different binding rules.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("sAddr")>
        Public Property SAddr() As String
            Get
                Return Me.p_attribute_sAddr
            End Get
            Set
                Me.p_attribute_sAddr = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("bType", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property BType() As String
            Get
                Return Me.p_attribute_bType
            End Get
            Set
                Me.p_attribute_bType = value
            End Set
        End Property

        ''' <summary>
        ''' Has no Nothing state of its own. Presence in the XML is tracked separately by the flag
        ''' that the setter raises.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("valKind", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property ValKind() As tValKindEnum
            Get
                Return Me.p_attribute_valKind
            End Get
            Set
                Me.p_attribute_valKind = value
                ' Raised on every assignment, including the one the serializer makes while
                ' reading. No member ever lowers it, so assigning Set back after another value
                ' still marks valKind for output.
                Me.p_attribute_valKind_specified = True
            End Set
        End Property

        ''' <summary>
        ''' False until the ValKind setter runs. It is the only record of whether valKind was read
        ''' or assigned.
        ''' </summary>
        Private p_attribute_valKind_specified As Boolean

        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. XmlSerializer pairs any Boolean property
        ''' named XxxSpecified with Xxx and skips writing Xxx when the flag is False.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property ValKindSpecified() As Boolean
            Get
                Return Me.p_attribute_valKind_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("type", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property

        ''' <summary>
        ''' Same presence rule as ValKind. An object whose Count was never assigned writes no count
        ''' attribute, even though the getter returns "0".
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("count", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Count() As String
            Get
                Return Me.p_attribute_count
            End Get
            Set
                Me.p_attribute_count = value
                ' Set for any string, including Nothing. After Count = Nothing the flag still
                ' reads True.
                Me.p_attribute_count_specified = True
            End Set
        End Property

        Private p_attribute_count_specified As Boolean

        ''' <summary>
        ''' Read-only, so the serializer cannot set it directly. It becomes True only through the
        ''' Count setter.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property CountSpecified() As Boolean
            Get
                Return Me.p_attribute_count_specified
            End Get
        End Property

        ''' <summary>
        ''' Unqualified Boolean attribute. XmlSerializer parses it as xs:boolean, so "true",
        ''' "false", "1" and "0" are accepted and any other text makes reading fail.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("valImport")>
        Public Property ValImport() As Boolean
            Get
                Return Me.p_attribute_valImport
            End Get
            Set
                Me.p_attribute_valImport = value
                ' Raised even when False is assigned. Explicitly writing ValImport = False
                ' therefore produces valImport="false" on output, while an untouched object omits
                ' the attribute.
                Me.p_attribute_valImport_specified = True
            End Set
        End Property

        Private p_attribute_valImport_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property ValImportSpecified() As Boolean
            Get
                Return Me.p_attribute_valImport_specified
            End Get
        End Property

        ''' <summary>
        ''' Each Val child element becomes one array entry in document order, with no wrapper
        ''' element. The field has no initializer, so an object built in code holds Nothing until
        ''' assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Val", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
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
    ''' Abstract base that adds a type attribute and two repeated child lists to the members
    ''' inherited from tPowerSystemResource.
    ''' </summary>
    Public MustInherit Class tAbstractEqFuncSubFunc
        Inherits tPowerSystemResource
        Private p_attribute_type As String

        Private p_element_generalequipment() As tGeneralEquipment

        Private p_element_eqsubfunction() As tEqSubFunction

        ''' <summary>
        ''' Unlike tAbstractDataAttribute.Type, this type attribute carries no Namespace and so
        ''' binds to an unqualified attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("type")>
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated GeneralEquipment children are collected directly into this array. It stays
        ''' Nothing when none are assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("GeneralEquipment", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property GeneralEquipment() As tGeneralEquipment()
            Get
                Return Me.p_element_generalequipment
            End Get
            Set
                Me.p_element_generalequipment = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated EqSubFunction elements fill this array in document order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("EqSubFunction", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property EqSubFunction() As tEqSubFunction()
            Get
                Return Me.p_element_eqsubfunction
            End Get
            Set
                Me.p_element_eqsubfunction = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Declares no members of its own. Every attribute, child element and piece of text under
    ''' AccessControl is captured by the catch-all properties of tAnyContentFromOtherNamespace.
    ''' </summary>
    Public Class tAccessControl
        Inherits tAnyContentFromOtherNamespace
    End Class

    ''' <summary>
    ''' Adds a qualified name attribute, three optional flags, single Server, ServerAt and Services
    ''' children, and three repeated child lists to tUnNaming's members.
    ''' </summary>
    Public Class tAccessPoint
        Inherits tUnNaming
        Private p_attribute_name As String

        ''' <summary>
        ''' Defaults to False with a companion presence flag, as do clock and kdc below. A document
        ''' without these attributes reads back as False with the flag unset, so the attributes are
        ''' omitted rather than written as "false".
        ''' </summary>
        Private p_attribute_router As Boolean = False

        Private p_attribute_clock As Boolean = False

        Private p_attribute_kdc As Boolean = False

        ''' <summary>
        ''' Single child element, not an array. It stays Nothing when the document has no Server
        ''' element.
        ''' </summary>
        Private p_element_server As tServer

        Private p_element_ln() As tLN

        Private p_element_serverat As tServerAt

        Private p_element_services As tServices

        ''' <summary>
        ''' GOOSESecurity and SMVSecurity share the tCertificate type and are told apart only by
        ''' element name.
        ''' </summary>
        Private p_element_goosesecurity() As tCertificate

        Private p_element_smvsecurity() As tCertificate

        <System.Xml.Serialization.XmlAttributeAttribute("name", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Name() As String
            Get
                Return Me.p_attribute_name
            End Get
            Set
                Me.p_attribute_name = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("router")>
        Public Property Router() As Boolean
            Get
                Return Me.p_attribute_router
            End Get
            Set
                Me.p_attribute_router = value
                ' Raised on any assignment. Only the getter result, not the flag, says whether
                ' routing is on.
                Me.p_attribute_router_specified = True
            End Set
        End Property

        Private p_attribute_router_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property RouterSpecified() As Boolean
            Get
                Return Me.p_attribute_router_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("clock")>
        Public Property Clock() As Boolean
            Get
                Return Me.p_attribute_clock
            End Get
            Set
                Me.p_attribute_clock = value
                ' Same presence tracking as Router. Assigning Clock marks the clock attribute for
                ' output whatever its value.
                Me.p_attribute_clock_specified = True
            End Set
        End Property

        Private p_attribute_clock_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property ClockSpecified() As Boolean
            Get
                Return Me.p_attribute_clock_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("kdc")>
        Public Property Kdc() As Boolean
            Get
                Return Me.p_attribute_kdc
            End Get
            Set
                Me.p_attribute_kdc = value
                ' Same presence tracking as Router and Clock, for the kdc attribute.
                Me.p_attribute_kdc_specified = True
            End Set
        End Property

        Private p_attribute_kdc_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property KdcSpecified() As Boolean
            Get
                Return Me.p_attribute_kdc_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Server", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Server() As tServer
            Get
                Return Me.p_element_server
            End Get
            Set
                Me.p_element_server = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated LN children are held in this array. It is separate from any logical nodes held
        ''' under Server.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("LN", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LN() As tLN()
            Get
                Return Me.p_element_ln
            End Get
            Set
                Me.p_element_ln = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("ServerAt", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property ServerAt() As tServerAt
            Get
                Return Me.p_element_serverat
            End Get
            Set
                Me.p_element_serverat = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Services", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Services() As tServices
            Get
                Return Me.p_element_services
            End Get
            Set
                Me.p_element_services = value
            End Set
        End Property

        ''' <summary>
        ''' Each GOOSESecurity element becomes one tCertificate entry, with no wrapper element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("GOOSESecurity", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property GOOSESecurity() As tCertificate()
            Get
                Return Me.p_element_goosesecurity
            End Get
            Set
                Me.p_element_goosesecurity = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("SMVSecurity", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property SMVSecurity() As tCertificate()
            Get
                Return Me.p_element_smvsecurity
            End Get
            Set
                Me.p_element_smvsecurity = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds only repeated P children. It has no base class, so unmapped attributes or children
    ''' under Address have nowhere to go.
    ''' </summary>
    Public Class tAddress
        Private p_element_p() As tP

        <System.Xml.Serialization.XmlElementAttribute("P", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property P() As tP()
            Get
                Return Me.p_element_p
            End Get
            Set
                Me.p_element_p = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Catch-all base: it keeps attributes, text and child elements that no mapped property in the
    ''' derived class claims, so they can be written back.
    ''' </summary>
    Public MustInherit Class tAnyContentFromOtherNamespace
        Private p_attribute_attributes() As System.Xml.XmlAttribute

        Private p_element_text As String

        Private p_element_elements() As Object

        ''' <summary>
        ''' XmlAnyAttribute gathers every attribute on the element that no other property of the
        ''' concrete class binds. The mapped attributes of subclasses are therefore not duplicated
        ''' here.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>
        Public Property Attributes() As System.Xml.XmlAttribute()
            Get
                Return Me.p_attribute_attributes
            End Get
            Set
                Me.p_attribute_attributes = value
            End Set
        End Property

        ''' <summary>
        ''' XmlText maps the element's character content to this one string.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>
        Public Property Text() As String
            Get
                Return Me.p_element_text
            End Get
            Set
                Me.p_element_text = value
            End Set
        End Property

        ''' <summary>
        ''' XmlAnyElement collects the child elements that no mapped property claims, in document
        ''' order. Writing emits them back unchanged.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()>
        Public Property Elements() As Object()
            Get
                Return Me.p_element_elements
            End Get
            Set
                Me.p_element_elements = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Abstract base for logical node content. It adds the lnType reference and the data set,
    ''' control block, instance, input and log collections to tUnNaming's members.
    ''' </summary>
    Public MustInherit Class tAnyLN
        Inherits tUnNaming
        ''' <summary>
        ''' Kept as a plain string. Nothing here looks up or checks the type it names.
        ''' </summary>
        Private p_attribute_lnType As String

        Private p_element_dataset() As tDataSet

        Private p_element_reportcontrol() As tReportControl

        Private p_element_logcontrol() As tLogControl

        Private p_element_doi() As tDOI

        ''' <summary>
        ''' Single Inputs element. It stays Nothing when absent, while the other children here are
        ''' arrays.
        ''' </summary>
        Private p_element_inputs As tInputs

        Private p_element_log() As tLog

        <System.Xml.Serialization.XmlAttributeAttribute("lnType", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LnType() As String
            Get
                Return Me.p_attribute_lnType
            End Get
            Set
                Me.p_attribute_lnType = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DataSet", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property DataSet() As tDataSet()
            Get
                Return Me.p_element_dataset
            End Get
            Set
                Me.p_element_dataset = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("ReportControl", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property ReportControl() As tReportControl()
            Get
                Return Me.p_element_reportcontrol
            End Get
            Set
                Me.p_element_reportcontrol = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("LogControl", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LogControl() As tLogControl()
            Get
                Return Me.p_element_logcontrol
            End Get
            Set
                Me.p_element_logcontrol = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DOI", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property DOI() As tDOI()
            Get
                Return Me.p_element_doi
            End Get
            Set
                Me.p_element_doi = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Inputs", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Inputs() As tInputs
            Get
                Return Me.p_element_inputs
            End Get
            Set
                Me.p_element_inputs = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated Log elements fill this array in document order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Log", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Log() As tLog()
            Get
                Return Me.p_element_log
            End Get
            Set
                Me.p_element_log = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Plain holder for an association entry. It has no base class, so it carries no catch-all for
    ''' unmapped content.
    ''' </summary>
    Public Class tAssociation
        ''' <summary>
        ''' Starts as "" but, through the flag below, is written only after Desc is assigned.
        ''' Assigning "" explicitly still writes desc="".
        ''' </summary>
        Private p_attribute_desc As String = ""

        Private p_attribute_iedName As String

        Private p_attribute_ldInst As String

        ''' <summary>
        ''' Starts as "" with no presence flag. Because "" is not Nothing, XmlSerializer writes an
        ''' empty prefix attribute even for an object whose prefix was never set.
        ''' </summary>
        Private p_attribute_prefix As String = ""

        Private p_attribute_lnClass As String

        Private p_attribute_lnInst As String

        ''' <summary>
        ''' Enum attribute with no presence flag, so it is always written. It defaults to the member
        ''' whose underlying value is 0, and attribute text that matches no member makes reading
        ''' fail.
        ''' </summary>
        Private p_attribute_kind As tAssociationKindEnum

        Private p_attribute_associationID As String

        <System.Xml.Serialization.XmlAttributeAttribute("desc")>
        Public Property Desc() As String
            Get
                Return Me.p_attribute_desc
            End Get
            Set
                Me.p_attribute_desc = value
                ' Raised by any assignment, including Nothing, and never cleared.
                Me.p_attribute_desc_specified = True
            End Set
        End Property

        Private p_attribute_desc_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return Me.p_attribute_desc_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("iedName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property IedName() As String
            Get
                Return Me.p_attribute_iedName
            End Get
            Set
                Me.p_attribute_iedName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LdInst() As String
            Get
                Return Me.p_attribute_ldInst
            End Get
            Set
                Me.p_attribute_ldInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("prefix", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Prefix() As String
            Get
                Return Me.p_attribute_prefix
            End Get
            Set
                Me.p_attribute_prefix = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnClass", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LnClass() As String
            Get
                Return Me.p_attribute_lnClass
            End Get
            Set
                Me.p_attribute_lnClass = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LnInst() As String
            Get
                Return Me.p_attribute_lnInst
            End Get
            Set
                Me.p_attribute_lnInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("kind", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Kind() As tAssociationKindEnum
            Get
                Return Me.p_attribute_kind
            End Get
            Set
                Me.p_attribute_kind = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("associationID", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property AssociationID() As String
            Get
                Return Me.p_attribute_associationID
            End Get
            Set
                Me.p_attribute_associationID = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Abstract catch-all like tAnyContentFromOtherNamespace. Here, though, text is not bound as
    ''' character content: Text is a typed child element, and repeated Private children get their
    ''' own array.
    ''' </summary>
    Public MustInherit Class tBaseElement

        Private p_attribute_attributes() As System.Xml.XmlAttribute

        Private p_element_elements() As Object

        ''' <summary>
        ''' Text is a child element named Text holding a tText. It is not the element's character
        ''' content.
        ''' </summary>
        Private p_element_text As tText
        Private p_element_private() As tPrivate

        <System.Xml.Serialization.XmlAnyAttributeAttribute()>
        Public Property Attributes() As System.Xml.XmlAttribute()
            Get
                Return Me.p_attribute_attributes
            End Get
            Set
                Me.p_attribute_attributes = value
            End Set
        End Property

        ''' <summary>
        ''' Collects child elements that neither Text nor Private claims.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()>
        Public Property Elements() As Object()
            Get
                Return Me.p_element_elements
            End Get
            Set
                Me.p_element_elements = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Text", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Text() As tText
            Get
                Return Me.p_element_text
            End Get
            Set(ByVal Value As tText)
                Me.p_element_text = Value
            End Set
        End Property

        ''' <summary>
        ''' Brackets are needed because Private is a Visual Basic keyword. The XML element name
        ''' still comes from the attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Private", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property [Private]() As tPrivate()
            Get
                Return Me.p_element_private
            End Get
            Set(ByVal Value As tPrivate())
                Me.p_element_private = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds the equipment, connectivity node and function lists to tEquipmentContainer's inherited
    ''' members.
    ''' </summary>
    Public Class tBay
        Inherits tEquipmentContainer
        Private p_element_conductingequipment() As tConductingEquipment

        Private p_element_connectivitynode() As tConnectivityNode

        Private p_element_function() As tFunction

        <System.Xml.Serialization.XmlElementAttribute("ConductingEquipment", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property ConductingEquipment() As tConductingEquipment()
            Get
                Return Me.p_element_conductingequipment
            End Get
            Set
                Me.p_element_conductingequipment = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("ConnectivityNode", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property ConnectivityNode() As tConnectivityNode()
            Get
                Return Me.p_element_connectivitynode
            End Get
            Set
                Me.p_element_connectivitynode = value
            End Set
        End Property

        ''' <summary>
        ''' Brackets escape the Function keyword. The element name is still "Function".
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Function", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property [Function]() As tFunction()
            Get
                Return Me.p_element_function
            End Get
            Set
                Me.p_element_function = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds nothing to tAbstractDataAttribute. It exists so the serializer can map BDA elements to
    ''' their own type.
    ''' </summary>
    Public Class tBDA
        Inherits tAbstractDataAttribute
    End Class

    ''' <summary>
    ''' A bit-rate value whose number is the element's text, with optional unit and multiplier
    ''' attributes.
    ''' </summary>
    Public Class tBitRateInMbPerSec
        Private p_attribute_unit As String

        ''' <summary>
        ''' Enum with a presence flag. Until assigned it holds the member whose underlying value is
        ''' 0 and is not written.
        ''' </summary>
        Private p_attribute_multiplier As tUnitMultiplierEnum

        ''' <summary>
        ''' Defaults to 0. Since Decimal has no Nothing state, an element with no text cannot be
        ''' told apart from one holding 0 once read.
        ''' </summary>
        Private p_element_value As Decimal

        ''' <summary>
        ''' Unqualified attribute, while multiplier below is namespace-qualified.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("unit")>
        Public Property Unit() As String
            Get
                Return Me.p_attribute_unit
            End Get
            Set
                Me.p_attribute_unit = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("multiplier", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Multiplier() As tUnitMultiplierEnum
            Get
                Return Me.p_attribute_multiplier
            End Get
            Set
                Me.p_attribute_multiplier = value
                Me.p_attribute_multiplier_specified = True
            End Set
        End Property

        Private p_attribute_multiplier_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property MultiplierSpecified() As Boolean
            Get
                Return Me.p_attribute_multiplier_specified
            End Get
        End Property

        ''' <summary>
        ''' The element's text is parsed as xs:decimal with invariant formatting. For example,
        ''' "100.5" reads as 100.5, while "1,5" or an empty string makes reading fail.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>
        Public Property Value() As Decimal
            Get
                Return Me.p_element_value
            End Get
            Set
                Me.p_element_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Two string attributes naming a certificate party. It is used for both the subject and the
    ''' issuer of tCertificate.
    ''' </summary>
    Public Class tCert

        Private p_attribute_commonName As String

        Private p_attribute_idHierarchy As String

        <System.Xml.Serialization.XmlAttributeAttribute("commonName")>
        Public Property CommonName() As String
            Get
                Return Me.p_attribute_commonName
            End Get
            Set
                Me.p_attribute_commonName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("idHierarchy")>
        Public Property IdHierarchy() As String
            Get
                Return Me.p_attribute_idHierarchy
            End Get
            Set
                Me.p_attribute_idHierarchy = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds a transfer number, a serial number, and Subject and IssuerName children to tNaming's
    ''' members.
    ''' </summary>
    Public Class tCertificate
        Inherits tNaming
        ''' <summary>
        ''' Unsigned 32-bit. Attribute text outside 0 to 4294967295, or with a sign or decimal
        ''' point, cannot be read into it.
        ''' </summary>
        Private p_attribute_xferNumber As UInt32

        ''' <summary>
        ''' Kept as a string, so serial numbers of any length or format pass through unchanged.
        ''' </summary>
        Private p_attribute_serialNumber As String

        Private p_element_subject As tCert

        Private p_element_issuername As tCert

        <System.Xml.Serialization.XmlAttributeAttribute("xferNumber")>
        Public Property XferNumber() As UInt32
            Get
                Return Me.p_attribute_xferNumber
            End Get
            Set
                Me.p_attribute_xferNumber = value
                ' Raised on any assignment. A certificate read without xferNumber keeps 0 but does
                ' not write it back.
                Me.p_attribute_xferNumber_specified = True
            End Set
        End Property

        Private p_attribute_xferNumber_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property XferNumberSpecified() As Boolean
            Get
                Return Me.p_attribute_xferNumber_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("serialNumber")>
        Public Property SerialNumber() As String
            Get
                Return Me.p_attribute_serialNumber
            End Get
            Set
                Me.p_attribute_serialNumber = value
            End Set
        End Property

        ''' <summary>
        ''' Subject and IssuerName share the tCert shape and are distinguished only by element name.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Subject", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Subject() As tCert
            Get
                Return Me.p_element_subject
            End Get
            Set
                Me.p_element_subject = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("IssuerName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property IssuerName() As tCert
            Get
                Return Me.p_element_issuername
            End Get
            Set
                Me.p_element_issuername = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries the same desc, iedName, ldInst, prefix, lnClass and lnInst addressing attributes as
    ''' tAssociation, with apRef in place of kind and associationID.
    ''' </summary>
    Public Class tClientLN
        Private p_attribute_desc As String = ""

        Private p_attribute_iedName As String

        Private p_attribute_ldInst As String

        ''' <summary>
        ''' As in tAssociation, an unassigned prefix is "" and so is written as an empty attribute.
        ''' </summary>
        Private p_attribute_prefix As String = ""

        Private p_attribute_lnClass As String

        Private p_attribute_lnInst As String

        Private p_attribute_apRef As String

        <System.Xml.Serialization.XmlAttributeAttribute("desc")>
        Public Property Desc() As String
            Get
                Return Me.p_attribute_desc
            End Get
            Set
                Me.p_attribute_desc = value
                ' Raised on any assignment, so an explicit Desc = "" still writes desc="".
                Me.p_attribute_desc_specified = True
            End Set
        End Property

        Private p_attribute_desc_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return Me.p_attribute_desc_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("iedName", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property IedName() As String
            Get
                Return Me.p_attribute_iedName
            End Get
            Set
                Me.p_attribute_iedName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LdInst() As String
            Get
                Return Me.p_attribute_ldInst
            End Get
            Set
                Me.p_attribute_ldInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("prefix", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Prefix() As String
            Get
                Return Me.p_attribute_prefix
            End Get
            Set
                Me.p_attribute_prefix = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnClass", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LnClass() As String
            Get
                Return Me.p_attribute_lnClass
            End Get
            Set
                Me.p_attribute_lnClass = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property LnInst() As String
            Get
                Return Me.p_attribute_lnInst
            End Get
            Set
                Me.p_attribute_lnInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("apRef", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property ApRef() As String
            Get
                Return Me.p_attribute_apRef
            End Get
            Set
                Me.p_attribute_apRef = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Client capability flags and limits. The seven Boolean flags each default to False with a
    ''' presence flag, and the four max values are unparsed strings.
    ''' </summary>
    Public Class tClientServices
        Private p_attribute_goose As Boolean = False

        Private p_attribute_gsse As Boolean = False

        Private p_attribute_bufReport As Boolean = False

        Private p_attribute_unbufReport As Boolean = False

        Private p_attribute_readLog As Boolean = False

        Private p_attribute_sv As Boolean = False

        Private p_attribute_supportsLdName As Boolean = False

        ''' <summary>
        ''' These maxima are held as text, and nothing here checks that they are numeric or
        ''' non-negative.
        ''' </summary>
        Private p_attribute_maxAttributes As String

        Private p_attribute_maxReports As String

        Private p_attribute_maxGOOSE As String

        Private p_attribute_maxSMV As String

        ''' <summary>
        ''' Single optional child. It stays Nothing when the document has no TimeSyncProt element.
        ''' </summary>
        Private p_element_timesyncprot As tTimeSyncProt

        <System.Xml.Serialization.XmlAttributeAttribute("goose")>
        Public Property Goose() As Boolean
            Get
                Return Me.p_attribute_goose
            End Get
            Set
                Me.p_attribute_goose = value
                ' Raised even for False, so setting Goose = False explicitly writes goose="false".
                Me.p_attribute_goose_specified = True
            End Set
        End Property

        Private p_attribute_goose_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property GooseSpecified() As Boolean
            Get
                Return Me.p_attribute_goose_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("gsse")>
        Public Property Gsse() As Boolean
            Get
                Return Me.p_attribute_gsse
            End Get
            Set
                Me.p_attribute_gsse = value
                ' Same presence tracking as Goose, for the gsse attribute.
                Me.p_attribute_gsse_specified = True
            End Set
        End Property

        Private p_attribute_gsse_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property GsseSpecified() As Boolean
            Get
                Return Me.p_attribute_gsse_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("bufReport")>
        Public Property BufReport() As Boolean
            Get
                Return Me.p_attribute_bufReport
            End Get
            Set
                Me.p_attribute_bufReport = value
                ' Same presence tracking, for the bufReport attribute.
                Me.p_attribute_bufReport_specified = True
            End Set
        End Property

        Private p_attribute_bufReport_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property BufReportSpecified() As Boolean
            Get
                Return Me.p_attribute_bufReport_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("unbufReport")>
        Public Property UnbufReport() As Boolean
            Get
                Return Me.p_attribute_unbufReport
            End Get
            Set
                Me.p_attribute_unbufReport = value
                Me.p_attribute_unbufReport_specified = True
            End Set
        End Property

        Private p_attribute_unbufReport_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property UnbufReportSpecified() As Boolean
            Get
                Return Me.p_attribute_unbufReport_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("readLog")>
        Public Property ReadLog() As Boolean
            Get
                Return Me.p_attribute_readLog
            End Get
            Set
                Me.p_attribute_readLog = value
                ' Same presence tracking, for the readLog attribute.
                Me.p_attribute_readLog_specified = True
            End Set
        End Property

        Private p_attribute_readLog_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property ReadLogSpecified() As Boolean
            Get
                Return Me.p_attribute_readLog_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("sv")>
        Public Property Sv() As Boolean
            Get
                Return Me.p_attribute_sv
            End Get
            Set
                Me.p_attribute_sv = value
                Me.p_attribute_sv_specified = True
            End Set
        End Property

        Private p_attribute_sv_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property SvSpecified() As Boolean
            Get
                Return Me.p_attribute_sv_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("supportsLdName")>
        Public Property SupportsLdName() As Boolean
            Get
                Return Me.p_attribute_supportsLdName
            End Get
            Set
                Me.p_attribute_supportsLdName = value
                ' Same presence tracking, for the supportsLdName attribute.
                Me.p_attribute_supportsLdName_specified = True
            End Set
        End Property

        Private p_attribute_supportsLdName_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property SupportsLdNameSpecified() As Boolean
            Get
                Return Me.p_attribute_supportsLdName_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("maxAttributes")>
        Public Property MaxAttributes() As String
            Get
                Return Me.p_attribute_maxAttributes
            End Get
            Set
                Me.p_attribute_maxAttributes = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("maxReports")>
        Public Property MaxReports() As String
            Get
                Return Me.p_attribute_maxReports
            End Get
            Set
                Me.p_attribute_maxReports = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("maxGOOSE")>
        Public Property MaxGOOSE() As String
            Get
                Return Me.p_attribute_maxGOOSE
            End Get
            Set
                Me.p_attribute_maxGOOSE = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("maxSMV")>
        Public Property MaxSMV() As String
            Get
                Return Me.p_attribute_maxSMV
            End Get
            Set
                Me.p_attribute_maxSMV = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("TimeSyncProt", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property TimeSyncProt() As tTimeSyncProt
            Get
                Return Me.p_element_timesyncprot
            End Get
            Set
                Me.p_element_timesyncprot = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds an optional ipv6 flag to the members inherited from tServiceYesNo.
    ''' </summary>
    Public Class tCommProt
        Inherits tServiceYesNo

        Private p_attribute_ipv6 As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("ipv6")>
        Public Property Ipv6() As Boolean
            Get
                Return Me.p_attribute_ipv6
            End Get
            Set
                Me.p_attribute_ipv6 = value
                ' Raised on any assignment, so an ipv6 flag read from a document is written back
                ' even when it is False.
                Me.p_attribute_ipv6_specified = True
            End Set
        End Property

        Private p_attribute_ipv6_specified As Boolean

        ''' <summary>
        ''' XmlIgnore is the short form of XmlIgnoreAttribute and has the same effect as on the
        ''' other presence flags.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property Ipv6Specified() As Boolean
            Get
                Return Me.p_attribute_ipv6_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds only the repeated SubNetwork children on top of tUnNaming's members.
    ''' </summary>
    Public Class tCommunication
        Inherits tUnNaming

        Private p_element_subnetwork() As tSubNetwork

        <System.Xml.Serialization.XmlElementAttribute("SubNetwork", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property SubNetwork() As tSubNetwork()
            Get
                Return Me.p_element_subnetwork
            End Get
            Set
                Me.p_element_subnetwork = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds a namespace-qualified type attribute and repeated EqFunction children to
    ''' tAbstractConductingEquipment's members.
    ''' </summary>
    Public Class tConductingEquipment
        Inherits tAbstractConductingEquipment

        Private p_attribute_type As String

        Private p_element_eqfunction() As tEqFunction

        <System.Xml.Serialization.XmlAttributeAttribute("type", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("EqFunction", [Namespace]:="http://www.iec.ch/61850/2003/SCL")>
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
    ''' Two optional Boolean flags, each defaulting to False and written only after its setter has
    ''' run.
    ''' </summary>
    Public Class tConfLNs
        Private p_attribute_fixPrefix As Boolean = False

        Private p_attribute_fixLnInst As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("fixPrefix")>
        Public Property FixPrefix() As Boolean
            Get
                Return Me.p_attribute_fixPrefix
            End Get
            Set
                Me.p_attribute_fixPrefix = value
                ' Raised on any assignment. FixPrefixSpecified then stays True for the life of the
                ' object.
                Me.p_attribute_fixPrefix_specified = True
            End Set
        End Property

        Private p_attribute_fixPrefix_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property FixPrefixSpecified() As Boolean
            Get
                Return Me.p_attribute_fixPrefix_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("fixLnInst")>
        Public Property FixLnInst() As Boolean
            Get
                Return Me.p_attribute_fixLnInst
            End Get
            Set
                Me.p_attribute_fixLnInst = value
                ' Same presence tracking, for the fixLnInst attribute.
                Me.p_attribute_fixLnInst_specified = True
            End Set
        End Property

        Private p_attribute_fixLnInst_specified As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property FixLnInstSpecified() As Boolean
            Get
                Return Me.p_attribute_fixLnInst_specified
            End Get
        End Property
    End Class
End Namespace
