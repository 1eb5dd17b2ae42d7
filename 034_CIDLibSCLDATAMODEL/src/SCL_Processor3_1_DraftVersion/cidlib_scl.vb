' Maps elements of the IEC 61850 SCL schema onto plain classes that
' System.Xml.Serialization.XmlSerializer reads and writes. Each public property is bound to one
' XML attribute, child element or text node, and each is backed by a private field. All data
' passes through the serializer: when reading, it calls each setter for what the document
' contains, and when writing, it reads the getters back. Optional attributes keep a second Boolean
' field that only their setter turns on, and a matching read-only XxxSpecified property tells the
' serializer whether to emit that attribute. The many tP_ classes differ mainly in the schema type
' name they register, which is how the serializer tells one derived tP type from another.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion

''' <summary>
''' Extends tEquipment with a transformer kind and two lists of repeated child elements. None of the
''' three members uses the Specified pattern, so each is written whenever it holds a value.
''' </summary>
Public Class tPowerTransformer

    Inherits tEquipment

    ''' <summary>
    ''' The kind is a value type with no Specified flag, so it is always serialized. An object whose
    ''' Type was never assigned writes the enumeration's zero-valued member.
    ''' </summary>
    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As tPowerTransformerEnum
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As tPowerTransformerEnum)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As tPowerTransformerEnum

    ''' <summary>
    ''' Each TransformerWinding child element becomes one array entry, in document order, with no
    ''' wrapper element around the list. The setter stores the array it is given, so assigning
    ''' replaces the whole list.
    ''' </summary>
    <XmlElementAttribute("TransformerWinding", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property TransformerWinding() As tTransformerWinding()
        Get
            Return Me.p_element_transformerwinding
        End Get
        Set(ByVal value As tTransformerWinding())
            Me.p_element_transformerwinding = value
        End Set
    End Property

    Dim p_element_transformerwinding() As tTransformerWinding

    ''' <summary>
    ''' Uses the same repeated-element mapping as TransformerWinding. The two arrays are
    ''' independent, and nothing here relates their lengths or contents.
    ''' </summary>
    <XmlElementAttribute("SubEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SubEquipment() As tSubEquipment()
        Get
            Return Me.p_element_subequipment
        End Get
        Set(ByVal value As tSubEquipment())
            Me.p_element_subequipment = value
        End Set
    End Property

    Dim p_element_subequipment() As tSubEquipment
End Class

''' <summary>
''' Adds two string attributes to its tAnyContentFromOtherNamespace base. Both are left Nothing when
''' the input lacks them, and they are written only when non-null.
''' </summary>
Public Class tPrivate

    Inherits tAnyContentFromOtherNamespace

    ''' <summary>
    ''' Unlike most attributes in this file, this one has no Namespace argument, so it binds to an
    ''' unqualified "type" attribute.
    ''' </summary>
    <XmlAttributeAttribute("type")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String

    <XmlAttributeAttribute("source")>
    Public Property Source() As String
        Get
            Return Me.p_attribute_source
        End Get
        Set(ByVal value As String)
            Me.p_attribute_source = value
        End Set
    End Property

    Dim p_attribute_source As String
End Class

''' <summary>
''' Holds one text value plus a type attribute. The Value property is the element's own character
''' content, not a child element.
''' </summary>
Public Class tProtNs

    <XmlAttributeAttribute("type")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    ''' <summary>
    ''' The field initializer makes "8-MMS" the value when the input has no type attribute or the
    ''' object is built in code. A non-null String is always serialized, so this default is written
    ''' out even if Type was never assigned; only setting Type to Nothing suppresses it.
    ''' </summary>
    Dim p_attribute_type As String = "8-MMS"

    ''' <summary>
    ''' XmlText maps this property to the element's whole text content. DataType declares that text
    ''' to the serializer as the XSD normalizedString type.
    ''' </summary>
    <XmlTextAttribute(DataType:="normalizedString")>
    Public Property Value() As String
        Get
            Return Me.p_element_value
        End Get
        Set(ByVal value As String)
            Me.p_element_value = value
        End Set
    End Property

    Dim p_element_value As String
End Class

''' <summary>
''' Places the class's schema type in the SCL namespace under its own class name. This is the name
''' the serializer uses to identify this derived tP type. Its only addition to tP is a
''' namespace-qualified type attribute.
''' </summary>
<XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_APPID

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' The schema type name contains hyphens, which a VB identifier cannot. TypeName therefore keeps
''' the XML name while the class uses underscores. Renaming the class leaves the XML unchanged, but
''' editing TypeName changes which XML type name maps here.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_C37-118-IP-Port", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_C37_118_IP_Port

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' As with tP_APPID, the class name doubles as the schema type name, since no TypeName is given.
''' </summary>
<XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_DNSName

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' Derives from tP_IPbase rather than directly from tP. That lets it stand wherever a member is
''' declared as tP_IPbase.
''' </summary>
<XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_IP

    Inherits tP_IPbase

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' Being MustInherit, this class cannot be created by the serializer. A value declared as tP_IPbase
''' must therefore arrive as a concrete subclass such as tP_IP, tP_IP_GATEWAY or tP_IP_SUBNET. It
''' adds no members of its own.
''' </summary>
<XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tP_IPbase

    Inherits tP

End Class

''' <summary>
''' This is a plain tP subtype registered under its class name, with the same qualified type
''' attribute as its siblings.
''' </summary>
<XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_IPv6ClassOfTraffic

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' Follows the same pattern as tP_IPv6ClassOfTraffic: a direct tP subtype whose only member is the
''' type attribute.
''' </summary>
<XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_IPv6FlowLabel

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' The hyphenated TypeName again differs from the class name. This subtype sits under tP_IPbase
''' alongside tP_IP and tP_IP_SUBNET.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_IP-GATEWAY", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_IP_GATEWAY

    Inherits tP_IPbase

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' This is the third tP_IPbase subtype, with the XML name kept in TypeName because of its hyphen.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_IP-SUBNET", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_IP_SUBNET

    Inherits tP_IPbase

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' TypeName preserves the hyphenated XML name. The class itself derives directly from tP, not from
''' tP_IPbase.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_MAC-Address", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_MAC_Address

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' Derives from the abstract tP_Port, so it can fill members declared as tP_Port as well as tP.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_MMS-Port", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_MMS_Port

    Inherits tP_Port

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' This and the following OSI classes share one shape. Each is a direct tP subtype that registers a
''' distinct hyphenated TypeName and adds one qualified type attribute, so the TypeName alone
''' decides which class an element maps to.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_OSI-AE-Invoke", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_AE_Invoke

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

<XmlTypeAttribute(TypeName:="tP_OSI-AE-Qualifier", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_AE_Qualifier

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

<XmlTypeAttribute(TypeName:="tP_OSI-AP-Invoke", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_AP_Invoke

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' Keep TypeName values distinct across these siblings. Two classes claiming the same XML type name
''' in one namespace would leave the serializer unable to map that name to a single class.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_OSI-AP-Title", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_AP_Title

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

<XmlTypeAttribute(TypeName:="tP_OSI-NSAP", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_NSAP

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

<XmlTypeAttribute(TypeName:="tP_OSI-PSEL", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_PSEL

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

<XmlTypeAttribute(TypeName:="tP_OSI-SSEL", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_SSEL

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

<XmlTypeAttribute(TypeName:="tP_OSI-TSEL", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_OSI_TSEL

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' Derives from tPAddr rather than tP and carries no XmlType attribute. Its schema type name is
''' therefore the class name in whatever default namespace the serializer was given.
''' </summary>
Public Class tP_PhysConn

    Inherits tPAddr

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' This abstract grouping for port types adds nothing itself. Members declared as tP_Port accept
''' either tP_MMS_Port or tP_SNTP_Port.
''' </summary>
<XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public MustInherit Class tP_Port

    Inherits tP

End Class

''' <summary>
''' This is the second tP_Port subtype, identified in XML by its hyphenated TypeName.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_SNTP-Port", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_SNTP_Port

    Inherits tP_Port

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' A direct tP subtype under a hyphenated TypeName, with the usual qualified type attribute.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_VLAN-ID", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_VLAN_ID

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' This is the last of the tP subtypes here, shaped exactly like tP_VLAN_ID.
''' </summary>
<XmlTypeAttribute(TypeName:="tP_VLAN-PRIORITY", Namespace:="http://www.iec.ch/61850/2003/SCL")>
Public Class tP_VLAN_PRIORITY

    Inherits tP

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String
End Class

''' <summary>
''' Holds three independent optional Boolean attributes. Each defaults to False and is written only
''' after its own setter has run. As a result, an explicit false is preserved, while an absent
''' attribute stays absent.
''' </summary>
Public Class tRedProt

    ''' <summary>
    ''' Example: reading hsr="false" calls this setter, making HsrSpecified True, so writing the
    ''' object back emits hsr="false" again. If hsr is missing, the setter never runs, Hsr reads
    ''' False, and the attribute is omitted on output.
    ''' </summary>
    <XmlAttributeAttribute("hsr")>
    Public Property Hsr() As Boolean
        Get
            Return Me.p_attribute_hsr
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_hsr = value
            Me.p_attribute_hsr_specified = True
        End Set
    End Property

    Dim p_attribute_hsr As Boolean = False

    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML. Because the property has no setter, only the
    ''' Hsr setter can turn the flag on, and nothing in the class turns it back off.
    ''' </summary>
    <XmlIgnoreAttribute()>
    Public ReadOnly Property HsrSpecified() As Boolean
        Get
            Return Me.p_attribute_hsr_specified
        End Get
    End Property

    Dim p_attribute_hsr_specified As Boolean = False

    ''' <summary>
    ''' Works the same way as Hsr, with its own flag, so setting one of the three never marks
    ''' another as specified.
    ''' </summary>
    <XmlAttributeAttribute("prp")>
    Public Property Prp() As Boolean
        Get
            Return Me.p_attribute_prp
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_prp = value
            Me.p_attribute_prp_specified = True
        End Set
    End Property

    Dim p_attribute_prp As Boolean = False

    <XmlIgnoreAttribute()>
    Public ReadOnly Property PrpSpecified() As Boolean
        Get
            Return Me.p_attribute_prp_specified
        End Get
    End Property

    Dim p_attribute_prp_specified As Boolean = False

    ''' <summary>
    ''' This is the third flag, again tracked separately. Assigning False still marks it specified
    ''' and causes rstp="false" to be written.
    ''' </summary>
    <XmlAttributeAttribute("rstp")>
    Public Property Rstp() As Boolean
        Get
            Return Me.p_attribute_rstp
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_rstp = value
            Me.p_attribute_rstp_specified = True
        End Set
    End Property

    Dim p_attribute_rstp As Boolean = False

    <XmlIgnoreAttribute()>
    Public ReadOnly Property RstpSpecified() As Boolean
        Get
            Return Me.p_attribute_rstp_specified
        End Get
    End Property

    Dim p_attribute_rstp_specified As Boolean = False
End Class

''' <summary>
''' Adds report identity, revision and buffering options, plus two optional child elements, to
''' tControlWithTriggerOpt. The rptID attribute is namespace-qualified, while confRev, buffered,
''' bufTime and indexed are unqualified, so each is matched only in that form.
''' </summary>
Public Class tReportControl

    Inherits tControlWithTriggerOpt

    <XmlAttributeAttribute("rptID", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property RptID() As String
        Get
            Return Me.p_attribute_rptID
        End Get
        Set(ByVal value As String)
            Me.p_attribute_rptID = value
        End Set
    End Property

    Dim p_attribute_rptID As String

    ''' <summary>
    ''' This attribute has no Specified flag, so confRev is always written, as 0 when never
    ''' assigned.
    ''' </summary>
    <XmlAttributeAttribute("confRev")>
    Public Property ConfRev() As UInteger
        Get
            Return Me.p_attribute_confRev
        End Get
        Set(ByVal value As UInteger)
            Me.p_attribute_confRev = value
        End Set
    End Property

    Dim p_attribute_confRev As UInteger

    ''' <summary>
    ''' Buffered reads False until set, and it is written only once its setter has run, whether on
    ''' reading or in code.
    ''' </summary>
    <XmlAttributeAttribute("buffered")>
    Public Property Buffered() As Boolean
        Get
            Return Me.p_attribute_buffered
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_buffered = value
            Me.p_attribute_buffered_specified = True
        End Set
    End Property

    Dim p_attribute_buffered As Boolean = False

    <XmlIgnoreAttribute()>
    Public ReadOnly Property BufferedSpecified() As Boolean
        Get
            Return Me.p_attribute_buffered_specified
        End Get
    End Property

    Dim p_attribute_buffered_specified As Boolean = False

    ''' <summary>
    ''' Example: a fresh object reports BufTime 0 and omits the attribute. Assigning 0 explicitly
    ''' sets the flag, so bufTime="0" is then written.
    ''' </summary>
    <XmlAttributeAttribute("bufTime")>
    Public Property BufTime() As UInteger
        Get
            Return Me.p_attribute_bufTime
        End Get
        Set(ByVal value As UInteger)
            Me.p_attribute_bufTime = value
            Me.p_attribute_bufTime_specified = True
        End Set
    End Property

    Dim p_attribute_bufTime As UInteger = 0

    <XmlIgnoreAttribute()>
    Public ReadOnly Property BufTimeSpecified() As Boolean
        Get
            Return Me.p_attribute_bufTime_specified
        End Get
    End Property

    Dim p_attribute_bufTime_specified As Boolean = False

    ''' <summary>
    ''' The initializer makes Indexed read True when the attribute is absent. Code that must
    ''' distinguish "absent" from "explicitly true" has to check IndexedSpecified, not the value.
    ''' </summary>
    <XmlAttributeAttribute("indexed")>
    Public Property Indexed() As Boolean
        Get
            Return Me.p_attribute_indexed
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_indexed = value
            Me.p_attribute_indexed_specified = True
        End Set
    End Property

    Dim p_attribute_indexed As Boolean = True

    <XmlIgnoreAttribute()>
    Public ReadOnly Property IndexedSpecified() As Boolean
        Get
            Return Me.p_attribute_indexed_specified
        End Get
    End Property

    Dim p_attribute_indexed_specified As Boolean = False

    ''' <summary>
    ''' This is a single optional child element. It is Nothing when absent from the input, and in
    ''' that case it is not written.
    ''' </summary>
    <XmlElementAttribute("OptFields", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property OptFields() As OptFields
        Get
            Return Me.p_element_optfields
        End Get
        Set(ByVal value As OptFields)
            Me.p_element_optfields = value
        End Set
    End Property

    Dim p_element_optfields As OptFields

    ''' <summary>
    ''' This is a second optional child element handled the same way. RptEnabled is independent of
    ''' OptFields, and either may be present without the other.
    ''' </summary>
    <XmlElementAttribute("RptEnabled", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property RptEnabled() As tRptEnabled
        Get
            Return Me.p_element_rptenabled
        End Get
        Set(ByVal value As tRptEnabled)
            Me.p_element_rptenabled = value
        End Set
    End Property

    Dim p_element_rptenabled As tRptEnabled
End Class

''' <summary>
''' Each of five settings is an enumeration that defaults to Fix, plus two Boolean flags. All seven
''' use the Specified pattern, so a freshly created object writes none of them yet reports Fix or
''' False when read.
''' </summary>
Public Class tReportSettings

    Inherits tServiceSettings

    ''' <summary>
    ''' Unlike tReportControl.RptID, which is free text, this rptID is a tServiceSettingsEnum value.
    ''' It is written as the enumeration's XML form only after being assigned.
    ''' </summary>
    <XmlAttributeAttribute("rptID", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property RptID() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_rptID
        End Get
        Set(ByVal value As tServiceSettingsEnum)
            Me.p_attribute_rptID = value
            Me.p_attribute_rptID_specified = True
        End Set
    End Property

    Dim p_attribute_rptID As tServiceSettingsEnum = tServiceSettingsEnum.Fix

    <XmlIgnoreAttribute()>
    Public ReadOnly Property RptIDSpecified() As Boolean
        Get
            Return Me.p_attribute_rptID_specified
        End Get
    End Property

    Dim p_attribute_rptID_specified As Boolean = False

    ''' <summary>
    ''' This follows the same pattern as RptID. OptFieldsSpecified stays False until the setter
    ''' runs, so the Fix default alone never appears in output.
    ''' </summary>
    <XmlAttributeAttribute("optFields", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property OptFields() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_optFields
        End Get
        Set(ByVal value As tServiceSettingsEnum)
            Me.p_attribute_optFields = value
            Me.p_attribute_optFields_specified = True
        End Set
    End Property

    Dim p_attribute_optFields As tServiceSettingsEnum = tServiceSettingsEnum.Fix

    <XmlIgnoreAttribute()>
    Public ReadOnly Property OptFieldsSpecified() As Boolean
        Get
            Return Me.p_attribute_optFields_specified
        End Get
    End Property

    Dim p_attribute_optFields_specified As Boolean = False

    <XmlAttributeAttribute("bufTime", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property BufTime() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_bufTime
        End Get
        Set(ByVal value As tServiceSettingsEnum)
            Me.p_attribute_bufTime = value
            Me.p_attribute_bufTime_specified = True
        End Set
    End Property

    Dim p_attribute_bufTime As tServiceSettingsEnum = tServiceSettingsEnum.Fix

    <XmlIgnoreAttribute()>
    Public ReadOnly Property BufTimeSpecified() As Boolean
        Get
            Return Me.p_attribute_bufTime_specified
        End Get
    End Property

    Dim p_attribute_bufTime_specified As Boolean = False

    ''' <summary>
    ''' TrgOps and IntgPd repeat the pattern, each with its own flag and a Fix default, so any
    ''' subset of the five settings can be present.
    ''' </summary>
    <XmlAttributeAttribute("trgOps", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property TrgOps() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_trgOps
        End Get
        Set(ByVal value As tServiceSettingsEnum)
            Me.p_attribute_trgOps = value
            Me.p_attribute_trgOps_specified = True
        End Set
    End Property

    Dim p_attribute_trgOps As tServiceSettingsEnum = tServiceSettingsEnum.Fix

    <XmlIgnoreAttribute()>
    Public ReadOnly Property TrgOpsSpecified() As Boolean
        Get
            Return Me.p_attribute_trgOps_specified
        End Get
    End Property

    Dim p_attribute_trgOps_specified As Boolean = False

    <XmlAttributeAttribute("intgPd", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property IntgPd() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_intgPd
        End Get
        Set(ByVal value As tServiceSettingsEnum)
            Me.p_attribute_intgPd = value
            Me.p_attribute_intgPd_specified = True
        End Set
    End Property

    Dim p_attribute_intgPd As tServiceSettingsEnum = tServiceSettingsEnum.Fix

    <XmlIgnoreAttribute()>
    Public ReadOnly Property IntgPdSpecified() As Boolean
        Get
            Return Me.p_attribute_intgPd_specified
        End Get
    End Property

    Dim p_attribute_intgPd_specified As Boolean = False

    ''' <summary>
    ''' resvTms and owner are unqualified Booleans, unlike the namespace-qualified enumeration
    ''' attributes above. Each is emitted only after being set.
    ''' </summary>
    <XmlAttributeAttribute("resvTms")>
    Public Property ResvTms() As Boolean
        Get
            Return Me.p_attribute_resvTms
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_resvTms = value
            Me.p_attribute_resvTms_specified = True
        End Set
    End Property

    Dim p_attribute_resvTms As Boolean = False

    <XmlIgnoreAttribute()>
    Public ReadOnly Property ResvTmsSpecified() As Boolean
        Get
            Return Me.p_attribute_resvTms_specified
        End Get
    End Property

    Dim p_attribute_resvTms_specified As Boolean = False

    <XmlAttributeAttribute("owner")>
    Public Property Owner() As Boolean
        Get
            Return Me.p_attribute_owner
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_owner = value
            Me.p_attribute_owner_specified = True
        End Set
    End Property

    Dim p_attribute_owner As Boolean = False

    <XmlIgnoreAttribute()>
    Public ReadOnly Property OwnerSpecified() As Boolean
        Get
            Return Me.p_attribute_owner_specified
        End Get
    End Property

    Dim p_attribute_owner_specified As Boolean = False
End Class

''' <summary>
''' Describes an element with an optional max count and a repeated ClientLN child list.
''' </summary>
Public Class tRptEnabled

    Inherits tUnNaming

    <XmlAttributeAttribute("max")>
    Public Property Max() As UInteger
        Get
            Return Me.p_attribute_max
        End Get
        Set(ByVal value As UInteger)
            Me.p_attribute_max = value
            Me.p_attribute_max_specified = True
        End Set
    End Property

    ''' <summary>
    ''' Example: if max is absent, Max returns 1, MaxSpecified is False, and nothing is written.
    ''' After Max = 1 is assigned, max="1" appears in the output even though the value did not
    ''' change.
    ''' </summary>
    Dim p_attribute_max As UInteger = 1

    <XmlIgnoreAttribute()>
    Public ReadOnly Property MaxSpecified() As Boolean
        Get
            Return Me.p_attribute_max_specified
        End Get
    End Property

    Dim p_attribute_max_specified As Boolean = False

    ''' <summary>
    ''' Each ClientLN child becomes one array entry in document order. The class does not compare
    ''' the array's length with Max.
    ''' </summary>
    <XmlElementAttribute("ClientLN", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ClientLN() As tClientLN()
        Get
            Return Me.p_element_clientln
        End Get
        Set(ByVal value As tClientLN())
            Me.p_element_clientln = value
        End Set
    End Property

    Dim p_element_clientln() As tClientLN
End Class

''' <summary>
''' Extends tControlWithIEDName with identification, sampling and security settings, an optional
''' SmvOpts child and an optional Protocol child. Only multicast, nofASDU, smpMod and securityEnable
''' are optional; smvID and smpRate have no Specified flag.
''' </summary>
Public Class tSampledValueControl

    Inherits tControlWithIEDName

    <XmlAttributeAttribute("smvID", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SmvID() As String
        Get
            Return Me.p_attribute_smvID
        End Get
        Set(ByVal value As String)
            Me.p_attribute_smvID = value
        End Set
    End Property

    Dim p_attribute_smvID As String

    ''' <summary>
    ''' Multicast defaults to True when absent. MulticastSpecified tells a missing attribute apart
    ''' from an explicit multicast="true".
    ''' </summary>
    <XmlAttributeAttribute("multicast")>
    Public Property Multicast() As Boolean
        Get
            Return Me.p_attribute_multicast
        End Get
        Set(ByVal value As Boolean)
            Me.p_attribute_multicast = value
            Me.p_attribute_multicast_specified = True
        End Set
    End Property

    Dim p_attribute_multicast As Boolean = True

    <XmlIgnoreAttribute()>
    Public ReadOnly Property MulticastSpecified() As Boolean
        Get
            Return Me.p_attribute_multicast_specified
        End Get
    End Property

    Dim p_attribute_multicast_specified As Boolean = False

    ''' <summary>
    ''' This attribute has no Specified flag, so smpRate is always written, as 0 if never assigned.
    ''' </summary>
    <XmlAttributeAttribute("smpRate")>
    Public Property SmpRate() As UInteger
        Get
            Return Me.p_attribute_smpRate
        End Get
        Set(ByVal value As UInteger)
            Me.p_attribute_smpRate = value
        End Set
    End Property

    Dim p_attribute_smpRate As UInteger

    ''' <summary>
    ''' The default of 1 applies only while NofASDUSpecified is False. Once assigned, any value
    ''' including 1 is written.
    ''' </summary>
    <XmlAttributeAttribute("nofASDU")>
    Public Property NofASDU() As UInteger
        Get
            Return Me.p_attribute_nofASDU
        End Get
        Set(ByVal value As UInteger)
            Me.p_attribute_nofASDU = value
            Me.p_attribute_nofASDU_specified = True
        End Set
    End Property

    Dim p_attribute_nofASDU As UInteger = 1

    <XmlIgnoreAttribute()>
    Public ReadOnly Property NofASDUSpecified() As Boolean
        Get
            Return Me.p_attribute_nofASDU_specified
        End Get
    End Property

    Dim p_attribute_nofASDU_specified As Boolean = False

    <XmlAttributeAttribute("smpMod", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SmpMod() As tSmpMod
        Get
            Return Me.p_attribute_smpMod
        End Get
        Set(ByVal value As tSmpMod)
            Me.p_attribute_smpMod = value
            Me.p_attribute_smpMod_specified = True
        End Set
    End Property

    ''' <summary>
    ''' SmpMod reads SmpPerPeriod until set. It is emitted only after its setter runs.
    ''' </summary>
    Dim p_attribute_smpMod As tSmpMod = tSmpMod.SmpPerPeriod

    <XmlIgnoreAttribute()>
    Public ReadOnly Property SmpModSpecified() As Boolean
        Get
            Return Me.p_attribute_smpMod_specified
        End Get
    End Property

    Dim p_attribute_smpMod_specified As Boolean = False

    <XmlAttributeAttribute("securityEnable", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SecurityEnable() As tPredefinedTypeOfSecurityEnum
        Get
            Return Me.p_attribute_securityEnable
        End Get
        Set(ByVal value As tPredefinedTypeOfSecurityEnum)
            Me.p_attribute_securityEnable = value
            Me.p_attribute_securityEnable_specified = True
        End Set
    End Property

    ''' <summary>
    ''' SecurityEnable reads None when absent. It is written only once assigned, so an explicit None
    ''' round-trips while a missing one stays missing.
    ''' </summary>
    Dim p_attribute_securityEnable As tPredefinedTypeOfSecurityEnum = tPredefinedTypeOfSecurityEnum.None

    <XmlIgnoreAttribute()>
    Public ReadOnly Property SecurityEnableSpecified() As Boolean
        Get
            Return Me.p_attribute_securityEnable_specified
        End Get
    End Property

    Dim p_attribute_securityEnable_specified As Boolean = False

    <XmlElementAttribute("SmvOpts", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SmvOpts() As SmvOpts
        Get
            Return Me.p_element_smvopts
        End Get
        Set(ByVal value As SmvOpts)
            Me.p_element_smvopts = value
        End Set
    End Property

    Dim p_element_smvopts As SmvOpts

    ''' <summary>
    ''' Maps the Protocol child element to the Protocol1 type. It is Nothing and not written when
    ''' absent.
    ''' </summary>
    <XmlElementAttribute("Protocol", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Protocol() As Protocol1
        Get
            Return Me.p_element_protocol
        End Get
        Set(ByVal value As Protocol1)
            Me.p_element_protocol = value
        End Set
    End Property

    Dim p_element_protocol As Protocol1
End Class

''' <summary>
''' Forms a recursive tree. Each tSDI can hold further tSDI children and DAI entries, so nested XML
''' of any depth maps onto nested objects.
''' </summary>
Public Class tSDI

    Inherits tUnNaming

    <XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Name() As String
        Get
            Return Me.p_attribute_name
        End Get
        Set(ByVal value As String)
            Me.p_attribute_name = value
        End Set
    End Property

    Dim p_attribute_name As String

    ''' <summary>
    ''' Ix defaults to 0. IxSpecified separates an explicit ix="0" from an element with no ix at
    ''' all.
    ''' </summary>
    <XmlAttributeAttribute("ix")>
    Public Property Ix() As UInteger
        Get
            Return Me.p_attribute_ix
        End Get
        Set(ByVal value As UInteger)
            Me.p_attribute_ix = value
            Me.p_attribute_ix_specified = True
        End Set
    End Property

    Dim p_attribute_ix As UInteger

    <XmlIgnoreAttribute()>
    Public ReadOnly Property IxSpecified() As Boolean
        Get
            Return Me.p_attribute_ix_specified
        End Get
    End Property

    Dim p_attribute_ix_specified As Boolean = False

    ''' <summary>
    ''' sAddr is a plain optional string, left Nothing when absent and written only when non-null.
    ''' </summary>
    <XmlAttributeAttribute("sAddr")>
    Public Property SAddr() As String
        Get
            Return Me.p_attribute_sAddr
        End Get
        Set(ByVal value As String)
            Me.p_attribute_sAddr = value
        End Set
    End Property

    Dim p_attribute_sAddr As String

    ''' <summary>
    ''' Because this property points back to tSDI, code walking the structure must recurse through
    ''' SDI at each level to reach every DAI.
    ''' </summary>
    <XmlElementAttribute("SDI", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SDI() As tSDI()
        Get
            Return Me.p_element_sdi
        End Get
        Set(ByVal value As tSDI())
            Me.p_element_sdi = value
        End Set
    End Property

    Dim p_element_sdi() As tSDI

    <XmlElementAttribute("DAI", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DAI() As tDAI()
        Get
            Return Me.p_element_dai
        End Get
        Set(ByVal value As tDAI())
            Me.p_element_dai = value
        End Set
    End Property

    Dim p_element_dai() As tDAI
End Class

''' <summary>
''' Holds three string attributes. None uses the Specified pattern, so each is written whenever
''' non-null.
''' </summary>
Public Class tSDO

    Inherits tUnNaming

    <XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Name() As String
        Get
            Return Me.p_attribute_name
        End Get
        Set(ByVal value As String)
            Me.p_attribute_name = value
        End Set
    End Property

    Dim p_attribute_name As String

    <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set(ByVal value As String)
            Me.p_attribute_type = value
        End Set
    End Property

    Dim p_attribute_type As String

    ''' <summary>
    ''' Count is stored as a String, not a number. The class neither parses nor checks it.
    ''' </summary>
    <XmlAttributeAttribute("count", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Count() As String
        Get
            Return Me.p_attribute_count
        End Get
        Set(ByVal value As String)
            Me.p_attribute_count = value
        End Set
    End Property

    ''' <summary>
    ''' The "0" initializer makes Count non-null from construction. It is therefore written even
    ''' when never assigned, and only setting Count to Nothing removes it from the output.
    ''' </summary>
    Dim p_attribute_count As String = "0"
End Class

''' <summary>
''' Describes a server with an optional timeout, an optional Authentication child and repeated
''' LDevice and Association children.
''' </summary>
Public Class tServer

    Inherits tUnNaming

    <XmlAttributeAttribute("timeout")>
    Public Property Timeout() As UInteger
        Get
            Return Me.p_attribute_timeout
        End Get
        Set(ByVal value As UInteger)
            Me.p_attribute_timeout = value
            Me.p_attribute_timeout_specified = True
        End Set
    End Property

    ''' <summary>
    ''' Example: with no timeout attribute, Timeout returns 30 and TimeoutSpecified is False, so
    ''' nothing is written. Assigning Timeout = 30 sets the flag, and timeout="30" then appears.
    ''' </summary>
    Dim p_attribute_timeout As UInteger = 30

    <XmlIgnoreAttribute()>
    Public ReadOnly Property TimeoutSpecified() As Boolean
        Get
            Return Me.p_attribute_timeout_specified
        End Get
    End Property

    Dim p_attribute_timeout_specified As Boolean = False

    ''' <summary>
    ''' This is a single optional child element, Nothing when absent.
    ''' </summary>
    <XmlElementAttribute("Authentication", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Authentication() As Authentication
        Get
            Return Me.p_element_authentication
        End Get
        Set(ByVal value As Authentication)
            Me.p_element_authentication = value
        End Set
    End Property

    Dim p_element_authentication As Authentication

    ''' <summary>
    ''' LDevice and Association are each repeated without a wrapper element, preserving document
    ''' order within each list.
    ''' </summary>
    <XmlElementAttribute("LDevice", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property LDevice() As tLDevice()
        Get
            Return Me.p_element_ldevice
        End Get
        Set(ByVal value As tLDevice())
            Me.p_element_ldevice = value
        End Set
    End Property

    Dim p_element_ldevice() As tLDevice

    <XmlElementAttribute("Association", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Association() As tAssociation()
        Get
            Return Me.p_element_association
        End Get
        Set(ByVal value As tAssociation())
            Me.p_element_association = value
        End Set
    End Property

    Dim p_element_association() As tAssociation
End Class

''' <summary>
''' Holds one namespace-qualified apName attribute. It is Nothing when absent and omitted on output
''' while Nothing.
''' </summary>
Public Class tServerAt

    Inherits tUnNaming

    <XmlAttributeAttribute("apName", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property ApName() As String
        Get
            Return Me.p_attribute_apName
        End Get
        Set(ByVal value As String)
            Me.p_attribute_apName = value
        End Set
    End Property

    Dim p_attribute_apName As String
End Class

End Namespace
