' Defines classes that XmlSerializer maps to and from parts of an SCL configuration document. The
' parts covered are data attributes and their instances, data sets and their FCDA members, type
' templates and enumerations, equipment and functions, external references, file-handling and
' GOOSE capability flags, and GSE timing. Each class keeps one private field per XML attribute,
' child element or text node, and exposes it through a property whose XmlAttribute, XmlElement or
' XmlText marker fixes the mapping. Optional attributes that cannot be Nothing are paired with a
' boolean flag that only the setter changes. A read-only XmlIgnore'd XxxSpecified property exposes
' that flag, and the serializer checks it before writing the attribute. Child collections are
' plain arrays written as repeated sibling elements with no wrapper, so the XML nesting mirrors
' the object graph.
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion

    ''' <summary>
    ''' Extends tAbstractDataAttribute with three optional boolean attributes and a functional
    ''' constraint. Each boolean starts False and is left out of the output until its setter runs,
    ''' so an object built in code writes no dchg, qchg or dupd, not even False, unless they are
    ''' assigned.
    ''' </summary>
    Public Class tDA
        Inherits tAbstractDataAttribute
        
        ''' <summary>
        ''' Holds the value only; whether dchg is written depends on the companion flag below, not
        ''' on this value.
        ''' </summary>
        Private p_attribute_dchg As Boolean = false
        
        ''' <summary>
        ''' Only the Dchg setter changes this, and it only ever sets it to True, so once assigned
        ''' the attribute stays in the output even after being set back to False.
        ''' </summary>
        Private p_attribute_dchg_specified As Boolean = false
        
        ''' <summary>
        ''' Same pattern as dchg: False by default and written only once Qchg has been assigned.
        ''' </summary>
        Private p_attribute_qchg As Boolean = false
        
        Private p_attribute_qchg_specified As Boolean = false
        
        ''' <summary>
        ''' Same pattern again for dupd; the value and its presence are tracked separately.
        ''' </summary>
        Private p_attribute_dupd As Boolean = false
        
        Private p_attribute_dupd_specified As Boolean = false
        
        Private p_attribute_fc As tFCEnum
        
        <System.Xml.Serialization.XmlAttributeAttribute("dchg")>  _
        Public Property Dchg As Boolean
            Get
                Return Me.p_attribute_dchg
            End Get
            Set
                Me.p_attribute_dchg = value
                ' Any assignment marks the attribute present, including one the serializer makes
                ' when it reads dchg from a file, so an explicit dchg="false" survives a load and
                ' save round trip.
                Me.p_attribute_dchg_specified = true
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps this flag from becoming an attribute itself; XmlSerializer still reads a
        ''' Boolean property named DchgSpecified to decide whether Dchg is emitted.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property DchgSpecified As Boolean
            Get
                Return Me.p_attribute_dchg_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("qchg")>  _
        Public Property Qchg As Boolean
            Get
                Return Me.p_attribute_qchg
            End Get
            Set
                Me.p_attribute_qchg = value
                ' Raising the flag here is what makes an explicit qchg="false" appear in the
                ' output instead of being dropped.
                Me.p_attribute_qchg_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property QchgSpecified As Boolean
            Get
                Return Me.p_attribute_qchg_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("dupd")>  _
        Public Property Dupd As Boolean
            Get
                Return Me.p_attribute_dupd
            End Get
            Set
                Me.p_attribute_dupd = value
                ' Any write, even of the default False, marks dupd for output.
                Me.p_attribute_dupd_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property DupdSpecified As Boolean
            Get
                Return Me.p_attribute_dupd_specified
            End Get
        End Property
        
        ''' <summary>
        ''' Fc has no companion flag, so the serializer always writes fc, using the enum's zero
        ''' value if it was never set; it is namespace-qualified while dchg, qchg and dupd are not.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("fc", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Fc As tFCEnum
            Get
                Return Me.p_attribute_fc
            End Get
            Set
                Me.p_attribute_fc = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Extends tUnNaming with one instantiated data attribute: its name, optional sAddr, valKind,
    ''' ix and valImport settings, and the Val elements that carry its configured values.
    ''' </summary>
    Public Class tDAI
        Inherits tUnNaming
        
        ''' <summary>
        ''' Name has no presence flag; as a reference-type attribute it is left out when Nothing and
        ''' written otherwise, even when empty.
        ''' </summary>
        Private p_attribute_name As String
        
        Private p_attribute_sAddr As String
        
        ''' <summary>
        ''' The enum value alone cannot show absence, because its default is a real member;
        ''' ValKindSpecified carries that information.
        ''' </summary>
        Private p_attribute_valKind As tValKindEnum
        
        Private p_attribute_valKind_specified As Boolean = false
        
        ''' <summary>
        ''' Ix is unsigned and 0 is a legal index, so the flag, not the number, distinguishes an
        ''' unset index from ix="0": an object whose setter was never called writes no ix, while one
        ''' given Ix = 0 writes ix="0".
        ''' </summary>
        Private p_attribute_ix As UInteger
        
        Private p_attribute_ix_specified As Boolean = false
        
        ''' <summary>
        ''' No initializer, so ValImport reads False when the attribute is absent, with
        ''' ValImportSpecified False to show it was not given.
        ''' </summary>
        Private p_attribute_valImport As Boolean
        
        Private p_attribute_valImport_specified As Boolean = false
        
        ''' <summary>
        ''' Stored as an array; each tVal becomes its own Val child element, in array order.
        ''' </summary>
        Private p_element_val() As tVal
        
        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Name As String
            Get
                Return Me.p_attribute_name
            End Get
            Set
                Me.p_attribute_name = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("sAddr")>  _
        Public Property SAddr As String
            Get
                Return Me.p_attribute_sAddr
            End Get
            Set
                Me.p_attribute_sAddr = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("valKind", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property ValKind As tValKindEnum
            Get
                Return Me.p_attribute_valKind
            End Get
            Set
                Me.p_attribute_valKind = value
                ' Assignment through the property, whether by code or by the serializer while
                ' reading, is the only way ValKindSpecified becomes True.
                Me.p_attribute_valKind_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property ValKindSpecified As Boolean
            Get
                Return Me.p_attribute_valKind_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("ix")>  _
        Public Property Ix As UInteger
            Get
                Return Me.p_attribute_ix
            End Get
            Set
                Me.p_attribute_ix = value
                ' Sets the flag for every value, including 0, which is what lets ix="0"
                ' round-trip.
                Me.p_attribute_ix_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property IxSpecified As Boolean
            Get
                Return Me.p_attribute_ix_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("valImport")>  _
        Public Property ValImport As Boolean
            Get
                Return Me.p_attribute_valImport
            End Get
            Set
                Me.p_attribute_valImport = value
                ' As with the other flags, setting valImport to False still causes
                ' valImport="false" to be written.
                Me.p_attribute_valImport_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property ValImportSpecified As Boolean
            Get
                Return Me.p_attribute_valImport_specified
            End Get
        End Property
        
        ''' <summary>
        ''' The getter returns the stored array itself, so changing an item through it changes this
        ''' object; adding or removing values needs a new array passed to the setter.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Val", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Val As tVal()
            Get
                Return Me.p_element_val
            End Get
            Set
                Me.p_element_val = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Extends tUnNaming with a data set's name and its members, each an FCDA reference written as
    ''' a repeated FCDA child element in array order.
    ''' </summary>
    Public Class tDataSet
        Inherits tUnNaming
        
        Private p_attribute_name As String
        
        ''' <summary>
        ''' Array order is the member order in the XML; nothing here sorts or removes duplicates.
        ''' </summary>
        Private p_element_fcda() As tFCDA
        
        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Name As String
            Get
                Return Me.p_attribute_name
            End Get
            Set
                Me.p_attribute_name = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("FCDA", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property FCDA As tFCDA()
            Get
                Return Me.p_element_fcda
            End Get
            Set
                Me.p_element_fcda = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Groups the reusable type definitions into four arrays with no attributes and no base class.
    ''' Each array maps to repeated sibling elements of one kind, with no wrapper element around
    ''' them.
    ''' </summary>
    Public Class tDataTypeTemplates
        
        ''' <summary>
        ''' Each array is independent; nothing in this class checks that names used elsewhere match
        ''' entries held here.
        ''' </summary>
        Private p_element_lnodetype() As tLNodeType
        
        Private p_element_dotype() As tDOType
        
        Private p_element_datype() As tDAType
        
        Private p_element_enumtype() As tEnumType
        
        <System.Xml.Serialization.XmlElementAttribute("LNodeType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LNodeType As tLNodeType()
            Get
                Return Me.p_element_lnodetype
            End Get
            Set
                Me.p_element_lnodetype = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("DOType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DOType As tDOType()
            Get
                Return Me.p_element_dotype
            End Get
            Set
                Me.p_element_dotype = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("DAType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DAType As tDAType()
            Get
                Return Me.p_element_datype
            End Get
            Set
                Me.p_element_datype = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("EnumType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property EnumType As tEnumType()
            Get
                Return Me.p_element_enumtype
            End Get
            Set
                Me.p_element_enumtype = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Extends tIDNaming with an optional iedType and arrays of BDA and ProtNs child elements.
    ''' </summary>
    Public Class tDAType
        Inherits tIDNaming
        
        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so IedType reads "" on an object that
        ''' lacked the attribute, while IedTypeSpecified stays False and the attribute is not
        ''' written back.
        ''' </summary>
        Private p_attribute_iedType As String = ""
        
        Private p_attribute_iedType_specified As Boolean = false
        
        Private p_element_bda() As tBDA
        
        Private p_element_protns() As tProtNs
        
        <System.Xml.Serialization.XmlAttributeAttribute("iedType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property IedType As String
            Get
                Return Me.p_attribute_iedType
            End Get
            Set
                Me.p_attribute_iedType = value
                ' Setting IedType, even to "", raises the flag, so iedType="" would then be
                ' written.
                Me.p_attribute_iedType_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property IedTypeSpecified As Boolean
            Get
                Return Me.p_attribute_iedType_specified
            End Get
        End Property
        
        ''' <summary>
        ''' BDA entries keep their array order in the output.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("BDA", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property BDA As tBDA()
            Get
                Return Me.p_element_bda
            End Get
            Set
                Me.p_element_bda = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("ProtNs", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property ProtNs As tProtNs()
            Get
                Return Me.p_element_protns
            End Get
            Set
                Me.p_element_protns = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Extends tUnNaming with one data object entry: name, type, an optional accessControl string
    ''' and an optional transient flag. Type is stored as plain text and is not looked up by this
    ''' class.
    ''' </summary>
    Public Class tDO
        Inherits tUnNaming
        
        Private p_attribute_name As String
        
        Private p_attribute_type As String
        
        ''' <summary>
        ''' AccessControl has no flag and no namespace qualifier; it is omitted only while Nothing.
        ''' </summary>
        Private p_attribute_accessControl As String
        
        ''' <summary>
        ''' Defaults to False and is written only after the Transient setter has run.
        ''' </summary>
        Private p_attribute_transient As Boolean = false
        
        Private p_attribute_transient_specified As Boolean = false
        
        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Name As String
            Get
                Return Me.p_attribute_name
            End Get
            Set
                Me.p_attribute_name = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Type As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("accessControl")>  _
        Public Property AccessControl As String
            Get
                Return Me.p_attribute_accessControl
            End Get
            Set
                Me.p_attribute_accessControl = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("transient")>  _
        Public Property Transient As Boolean
            Get
                Return Me.p_attribute_transient
            End Get
            Set
                Me.p_attribute_transient = value
                ' Any assignment, including False, marks transient for output.
                Me.p_attribute_transient_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property TransientSpecified As Boolean
            Get
                Return Me.p_attribute_transient_specified
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Extends tUnNaming with an instantiated data object: name, optional ix and accessControl, and
    ''' nested SDI and DAI arrays. Together with tDAI's Val list, these arrays let instance values
    ''' be built as a tree.
    ''' </summary>
    Public Class tDOI
        Inherits tUnNaming
        
        Private p_attribute_name As String
        
        ''' <summary>
        ''' Same unsigned-index rule as tDAI.Ix: ix="0" is written only if Ix was assigned.
        ''' </summary>
        Private p_attribute_ix As UInteger
        
        Private p_attribute_ix_specified As Boolean = false
        
        Private p_attribute_accessControl As String
        
        ''' <summary>
        ''' SDI and DAI are separate arrays, so when serialized all SDI elements come from one array
        ''' and all DAI elements from the other.
        ''' </summary>
        Private p_element_sdi() As tSDI
        
        Private p_element_dai() As tDAI
        
        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Name As String
            Get
                Return Me.p_attribute_name
            End Get
            Set
                Me.p_attribute_name = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("ix")>  _
        Public Property Ix As UInteger
            Get
                Return Me.p_attribute_ix
            End Get
            Set
                Me.p_attribute_ix = value
                ' Raised for every assigned value, so 0 is distinguishable from absent.
                Me.p_attribute_ix_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property IxSpecified As Boolean
            Get
                Return Me.p_attribute_ix_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("accessControl")>  _
        Public Property AccessControl As String
            Get
                Return Me.p_attribute_accessControl
            End Get
            Set
                Me.p_attribute_accessControl = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("SDI", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SDI As tSDI()
            Get
                Return Me.p_element_sdi
            End Get
            Set
                Me.p_element_sdi = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("DAI", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DAI As tDAI()
            Get
                Return Me.p_element_dai
            End Get
            Set
                Me.p_element_dai = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Extends tIDNaming with a cdc string, an optional iedType, and arrays of SDO and DA children.
    ''' Each DA is a tDA, so its fc and optional flags are serialized along with it.
    ''' </summary>
    Public Class tDOType
        Inherits tIDNaming
        
        ''' <summary>
        ''' Like tDAType, it starts as "" with its flag False, so reading gives "" rather than
        ''' Nothing when iedType was absent.
        ''' </summary>
        Private p_attribute_iedType As String = ""
        
        Private p_attribute_iedType_specified As Boolean = false
        
        ''' <summary>
        ''' Cdc has no flag; it is omitted while Nothing and written when it holds any string.
        ''' </summary>
        Private p_attribute_cdc As String
        
        Private p_element_sdo() As tSDO
        
        Private p_element_da() As tDA
        
        <System.Xml.Serialization.XmlAttributeAttribute("iedType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property IedType As String
            Get
                Return Me.p_attribute_iedType
            End Get
            Set
                Me.p_attribute_iedType = value
                ' Any assignment marks iedType present, even an empty one.
                Me.p_attribute_iedType_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property IedTypeSpecified As Boolean
            Get
                Return Me.p_attribute_iedType_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("cdc", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Cdc As String
            Get
                Return Me.p_attribute_cdc
            End Get
            Set
                Me.p_attribute_cdc = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("SDO", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SDO As tSDO()
            Get
                Return Me.p_element_sdo
            End Get
            Set
                Me.p_element_sdo = value
            End Set
        End Property
        
        ''' <summary>
        ''' Array order here is the order DA elements appear in the output.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DA", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DA As tDA()
            Get
                Return Me.p_element_da
            End Get
            Set
                Me.p_element_da = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds a decimal duration as element text, with optional unit and multiplier attributes. For
    ''' example, Value 100 with neither attribute setter called serializes as an element whose only
    ''' content is the text 100, with no unit or multiplier attribute.
    ''' </summary>
    Public Class tDurationInMilliSec
        
        ''' <summary>
        ''' The enum's default member cannot signal absence, so UnitSpecified carries that.
        ''' </summary>
        Private p_attribute_unit As tSIUnitEnum
        
        Private p_attribute_unit_specified As Boolean = false
        
        ''' <summary>
        ''' Same pattern as unit: the multiplier is written only after assignment.
        ''' </summary>
        Private p_attribute_multiplier As tUnitMultiplierEnum
        
        Private p_attribute_multiplier_specified As Boolean = false
        
        ''' <summary>
        ''' Decimal keeps fractional milliseconds exactly; it starts at 0 when no text is given.
        ''' </summary>
        Private p_element_value As Decimal
        
        <System.Xml.Serialization.XmlAttributeAttribute("unit", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Unit As tSIUnitEnum
            Get
                Return Me.p_attribute_unit
            End Get
            Set
                Me.p_attribute_unit = value
                ' Raising the flag here is the only path to writing the unit attribute.
                Me.p_attribute_unit_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property UnitSpecified As Boolean
            Get
                Return Me.p_attribute_unit_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("multiplier", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Multiplier As tUnitMultiplierEnum
            Get
                Return Me.p_attribute_multiplier
            End Get
            Set
                Me.p_attribute_multiplier = value
                ' Assigning even the enum's default member causes multiplier to be written.
                Me.p_attribute_multiplier_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property MultiplierSpecified As Boolean
            Get
                Return Me.p_attribute_multiplier_specified
            End Get
        End Property
        
        ''' <summary>
        ''' XmlText places the number as the element's text content, not as an attribute or child
        ''' element.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Value As Decimal
            Get
                Return Me.p_element_value
            End Get
            Set
                Me.p_element_value = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Declares no members of its own; all its content comes from tValueWithUnit, unlike
    ''' tDurationInMilliSec, which defines its own unit, multiplier and decimal text.
    ''' </summary>
    Public Class tDurationInSec
        Inherits tValueWithUnit
    End Class
    
    ''' <summary>
    ''' Extends tIDNaming with the list of EnumVal members, written as repeated EnumVal elements in
    ''' array order.
    ''' </summary>
    Public Class tEnumType
        Inherits tIDNaming
        
        Private p_element_enumval() As tEnumVal
        
        <System.Xml.Serialization.XmlElementAttribute("EnumVal", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property EnumVal As tEnumVal()
            Get
                Return Me.p_element_enumval
            End Get
            Set
                Me.p_element_enumval = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One enumeration member: a required integer ord, an optional desc, and the member's text as
    ''' element content. For example, Ord 2 with Value "B" is written as an EnumVal element with
    ''' ord="2" and text B, plus desc only if Desc was set.
    ''' </summary>
    Public Class tEnumVal
        
        ''' <summary>
        ''' No presence flag, so ord is always written, and reads 0 when never assigned.
        ''' </summary>
        Private p_attribute_ord As Integer
        
        ''' <summary>
        ''' Starts as "" with its flag False, so Desc reads "" on an object that lacked the
        ''' attribute, and nothing is written back.
        ''' </summary>
        Private p_attribute_desc As String = ""
        
        Private p_attribute_desc_specified As Boolean = false
        
        Private p_element_value As String
        
        <System.Xml.Serialization.XmlAttributeAttribute("ord")>  _
        Public Property Ord As Integer
            Get
                Return Me.p_attribute_ord
            End Get
            Set
                Me.p_attribute_ord = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("desc")>  _
        Public Property Desc As String
            Get
                Return Me.p_attribute_desc
            End Get
            Set
                Me.p_attribute_desc = value
                ' Any assignment, even "", marks desc for output.
                Me.p_attribute_desc_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property DescSpecified As Boolean
            Get
                Return Me.p_attribute_desc_specified
            End Get
        End Property
        
        ''' <summary>
        ''' DataType marks the text as the XML Schema normalizedString type; the property itself is
        ''' an ordinary String.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="normalizedString")>  _
        Public Property Value As String
            Get
                Return Me.p_element_value
            End Get
            Set
                Me.p_element_value = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' MustInherit; adds an optional virtual flag to tPowerSystemResource for equipment types such
    ''' as tGeneralEquipment.
    ''' </summary>
    Public MustInherit Class tEquipment
        Inherits tPowerSystemResource
        
        ''' <summary>
        ''' False by default; virtual is written only once the setter has run.
        ''' </summary>
        Private p_attribute_virtual As Boolean = false
        
        Private p_attribute_virtual_specified As Boolean = false
        
        <System.Xml.Serialization.XmlAttributeAttribute("virtual")>  _
        Public Property Virtual As Boolean
            Get
                Return Me.p_attribute_virtual
            End Get
            Set
                Me.p_attribute_virtual = value
                ' As elsewhere, assigning False still causes virtual="false" to be written.
                Me.p_attribute_virtual_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property VirtualSpecified As Boolean
            Get
                Return Me.p_attribute_virtual_specified
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' MustInherit; adds PowerTransformer and GeneralEquipment child arrays to tPowerSystemResource
    ''' for container types.
    ''' </summary>
    Public MustInherit Class tEquipmentContainer
        Inherits tPowerSystemResource
        
        ''' <summary>
        ''' Each array maps to repeated child elements of one name; the two kinds are kept in
        ''' separate arrays, not mixed.
        ''' </summary>
        Private p_element_powertransformer() As tPowerTransformer
        
        Private p_element_generalequipment() As tGeneralEquipment
        
        <System.Xml.Serialization.XmlElementAttribute("PowerTransformer", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property PowerTransformer As tPowerTransformer()
            Get
                Return Me.p_element_powertransformer
            End Get
            Set
                Me.p_element_powertransformer = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("GeneralEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property GeneralEquipment As tGeneralEquipment()
            Get
                Return Me.p_element_generalequipment
            End Get
            Set
                Me.p_element_generalequipment = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes one external reference by independent string parts: iedName, ldInst, prefix,
    ''' lnClass, lnInst, doName and daName. It also holds an internal address, an optional
    ''' serviceType, and a source control-block address in the src fields. The class neither
    ''' combines nor validates these parts.
    ''' </summary>
    Public Class tExtRef
        
        ''' <summary>
        ''' Starts as "" with its flag False, so Desc reads "" when the attribute was absent and is
        ''' not written back.
        ''' </summary>
        Private p_attribute_desc As String = ""
        
        Private p_attribute_desc_specified As Boolean = false
        
        Private p_attribute_iedName As String
        
        Private p_attribute_ldInst As String
        
        Private p_attribute_prefix As String
        
        Private p_attribute_lnClass As String
        
        ''' <summary>
        ''' Unlike the boolean-style flags, this one follows the content: it tracks whether the
        ''' stored lnInst is non-empty, not whether it was ever assigned.
        ''' </summary>
        Private p_attribute_lnInst As String
        
        Private p_attribute_lnInst_specified As Boolean = false
        
        Private p_attribute_doName As String
        
        Private p_attribute_daName As String
        
        ''' <summary>
        ''' IntAddr is not namespace-qualified, while most other string attributes of this class
        ''' are.
        ''' </summary>
        Private p_attribute_intAddr As String
        
        ''' <summary>
        ''' An enum cannot be Nothing, so ServiceTypeSpecified alone says whether serviceType was
        ''' given.
        ''' </summary>
        Private p_attribute_serviceType As tServiceType
        
        Private p_attribute_serviceType_specified As Boolean = false
        
        ''' <summary>
        ''' The src attributes have no flags; each is written whenever it is not Nothing.
        ''' </summary>
        Private p_attribute_srcLDInst As String
        
        Private p_attribute_srcPrefix As String
        
        Private p_attribute_srcLNClass As String
        
        Private p_attribute_srcLNInst As String
        
        Private p_attribute_srcCBName As String
        
        <System.Xml.Serialization.XmlAttributeAttribute("desc")>  _
        Public Property Desc As String
            Get
                Return Me.p_attribute_desc
            End Get
            Set
                Me.p_attribute_desc = value
                ' Any assignment, even "", raises the flag.
                Me.p_attribute_desc_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property DescSpecified As Boolean
            Get
                Return Me.p_attribute_desc_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property IedName As String
            Get
                Return Me.p_attribute_iedName
            End Get
            Set
                Me.p_attribute_iedName = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LdInst As String
            Get
                Return Me.p_attribute_ldInst
            End Get
            Set
                Me.p_attribute_ldInst = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Prefix As String
            Get
                Return Me.p_attribute_prefix
            End Get
            Set
                Me.p_attribute_prefix = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LnClass As String
            Get
                Return Me.p_attribute_lnClass
            End Get
            Set
                Me.p_attribute_lnClass = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LnInst As String
            Get
                Return Me.p_attribute_lnInst
            End Get
            Set
                Me.p_attribute_lnInst = value
                ' For example, LnInst = "1" raises the flag, and a later LnInst = "" or Nothing
                ' lowers it again, so an empty lnInst is never written.
                Me.p_attribute_lnInst_specified = Not (String.IsNullOrEmpty(value))
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property LnInstSpecified As Boolean
            Get
                Return Me.p_attribute_lnInst_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("doName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DoName As String
            Get
                Return Me.p_attribute_doName
            End Get
            Set
                Me.p_attribute_doName = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("daName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DaName As String
            Get
                Return Me.p_attribute_daName
            End Get
            Set
                Me.p_attribute_daName = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("intAddr")>  _
        Public Property IntAddr As String
            Get
                Return Me.p_attribute_intAddr
            End Get
            Set
                Me.p_attribute_intAddr = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("serviceType", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property ServiceType As tServiceType
            Get
                Return Me.p_attribute_serviceType
            End Get
            Set
                Me.p_attribute_serviceType = value
                ' Once set, serviceType stays in the output; nothing here clears the flag.
                Me.p_attribute_serviceType_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property ServiceTypeSpecified As Boolean
            Get
                Return Me.p_attribute_serviceType_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("srcLDInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SrcLDInst As String
            Get
                Return Me.p_attribute_srcLDInst
            End Get
            Set
                Me.p_attribute_srcLDInst = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("srcPrefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SrcPrefix As String
            Get
                Return Me.p_attribute_srcPrefix
            End Get
            Set
                Me.p_attribute_srcPrefix = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("srcLNClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SrcLNClass As String
            Get
                Return Me.p_attribute_srcLNClass
            End Get
            Set
                Me.p_attribute_srcLNClass = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("srcLNInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SrcLNInst As String
            Get
                Return Me.p_attribute_srcLNInst
            End Get
            Set
                Me.p_attribute_srcLNInst = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("srcCBName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SrcCBName As String
            Get
                Return Me.p_attribute_srcCBName
            End Get
            Set
                Me.p_attribute_srcCBName = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Names one data-set member by ldInst, prefix, lnClass, lnInst, doName, an optional daName, a
    ''' required fc and an optional ix. lnInst and daName use content-based flags and are written
    ''' only when non-empty.
    ''' </summary>
    Public Class tFCDA
        
        Private p_attribute_ldInst As String
        
        ''' <summary>
        ''' Prefix starts as "" rather than Nothing and has no flag, so reading it never yields
        ''' Nothing unless it is assigned Nothing.
        ''' </summary>
        Private p_attribute_prefix As String = ""
        
        Private p_attribute_lnClass As String
        
        ''' <summary>
        ''' As in tExtRef, the flag below follows whether the stored value is non-empty.
        ''' </summary>
        Private p_attribute_lnInst As String
        
        Private p_attribute_lnInst_specified As Boolean = false
        
        Private p_attribute_doName As String
        
        ''' <summary>
        ''' Same content-based rule as lnInst.
        ''' </summary>
        Private p_attribute_daName As String
        
        Private p_attribute_daName_specified As Boolean = false
        
        ''' <summary>
        ''' No flag, so fc is always written, using the enum's zero value if never set.
        ''' </summary>
        Private p_attribute_fc As tFCEnum
        
        ''' <summary>
        ''' Unsigned index with an assignment-based flag, so Ix = 0 writes ix="0" while an
        ''' unassigned Ix writes nothing.
        ''' </summary>
        Private p_attribute_ix As UInteger
        
        Private p_attribute_ix_specified As Boolean = false
        
        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LdInst As String
            Get
                Return Me.p_attribute_ldInst
            End Get
            Set
                Me.p_attribute_ldInst = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Prefix As String
            Get
                Return Me.p_attribute_prefix
            End Get
            Set
                Me.p_attribute_prefix = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LnClass As String
            Get
                Return Me.p_attribute_lnClass
            End Get
            Set
                Me.p_attribute_lnClass = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property LnInst As String
            Get
                Return Me.p_attribute_lnInst
            End Get
            Set
                Me.p_attribute_lnInst = value
                ' For example, "2" makes lnInst appear, while "" or Nothing suppresses it.
                Me.p_attribute_lnInst_specified = Not (String.IsNullOrEmpty(value))
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property LnInstSpecified As Boolean
            Get
                Return Me.p_attribute_lnInst_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("doName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DoName As String
            Get
                Return Me.p_attribute_doName
            End Get
            Set
                Me.p_attribute_doName = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("daName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property DaName As String
            Get
                Return Me.p_attribute_daName
            End Get
            Set
                Me.p_attribute_daName = value
                ' Setting DaName to "" or Nothing drops daName from the output, so an FCDA naming
                ' a whole data object carries no daName attribute.
                Me.p_attribute_daName_specified = Not (String.IsNullOrEmpty(value))
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property DaNameSpecified As Boolean
            Get
                Return Me.p_attribute_daName_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("fc", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Fc As tFCEnum
            Get
                Return Me.p_attribute_fc
            End Get
            Set
                Me.p_attribute_fc = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("ix")>  _
        Public Property Ix As UInteger
            Get
                Return Me.p_attribute_ix
            End Get
            Set
                Me.p_attribute_ix = value
                ' Raised for every value, including 0.
                Me.p_attribute_ix_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property IxSpecified As Boolean
            Get
                Return Me.p_attribute_ix_specified
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Adds mms, ftp and ftps flags to tServiceYesNo. mms defaults to True, ftp and ftps to False,
    ''' and none of them is written until its setter has run.
    ''' </summary>
    Public Class tFileHandling
        Inherits tServiceYesNo
        
        ''' <summary>
        ''' Starts True, so Mms reads True when the attribute was absent or never set, yet
        ''' MmsSpecified stays False and nothing is written; assigning True explicitly makes
        ''' mms="true" appear.
        ''' </summary>
        Private p_attribute_mms As Boolean = true
        
        Private p_attribute_mms_specified As Boolean = false
        
        ''' <summary>
        ''' Starts False; written only after Ftp is assigned.
        ''' </summary>
        Private p_attribute_ftp As Boolean = false
        
        Private p_attribute_ftp_specified As Boolean = false
        
        ''' <summary>
        ''' Starts False; written only after Ftps is assigned.
        ''' </summary>
        Private p_attribute_ftps As Boolean = false
        
        Private p_attribute_ftps_specified As Boolean = false
        
        <System.Xml.Serialization.XmlAttributeAttribute("mms")>  _
        Public Property Mms As Boolean
            Get
                Return Me.p_attribute_mms
            End Get
            Set
                Me.p_attribute_mms = value
                ' Flag raised on any assignment, so an explicit mms="false" or mms="true" survives
                ' a round trip.
                Me.p_attribute_mms_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property MmsSpecified As Boolean
            Get
                Return Me.p_attribute_mms_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("ftp")>  _
        Public Property Ftp As Boolean
            Get
                Return Me.p_attribute_ftp
            End Get
            Set
                Me.p_attribute_ftp = value
                ' Assigning even the default False causes ftp="false" to be written.
                Me.p_attribute_ftp_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property FtpSpecified As Boolean
            Get
                Return Me.p_attribute_ftp_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttributeAttribute("ftps")>  _
        Public Property Ftps As Boolean
            Get
                Return Me.p_attribute_ftps
            End Get
            Set
                Me.p_attribute_ftps = value
                ' Assigning even the default False causes ftps="false" to be written.
                Me.p_attribute_ftps_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property FtpsSpecified As Boolean
            Get
                Return Me.p_attribute_ftps_specified
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Derives directly from tPowerSystemResource and adds an optional type plus SubFunction,
    ''' GeneralEquipment and ConductingEquipment arrays.
    ''' </summary>
    Public Class tFunction
        Inherits tPowerSystemResource
        
        ''' <summary>
        ''' This type attribute is written without a namespace qualifier, unlike the type attribute
        ''' of tGeneralEquipment.
        ''' </summary>
        Private p_attribute_type As String
        
        ''' <summary>
        ''' Each child kind has its own array, so serialization writes the three kinds as separate
        ''' runs of elements.
        ''' </summary>
        Private p_element_subfunction() As tSubFunction
        
        Private p_element_generalequipment() As tGeneralEquipment
        
        Private p_element_conductingequipment() As tConductingEquipment
        
        <System.Xml.Serialization.XmlAttributeAttribute("type")>  _
        Public Property Type As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("SubFunction", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property SubFunction As tSubFunction()
            Get
                Return Me.p_element_subfunction
            End Get
            Set
                Me.p_element_subfunction = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("GeneralEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property GeneralEquipment As tGeneralEquipment()
            Get
                Return Me.p_element_generalequipment
            End Get
            Set
                Me.p_element_generalequipment = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("ConductingEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property ConductingEquipment As tConductingEquipment()
            Get
                Return Me.p_element_conductingequipment
            End Get
            Set
                Me.p_element_conductingequipment = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Adds a namespace-qualified type attribute to tEquipment; the virtual flag comes from that
    ''' base class.
    ''' </summary>
    Public Class tGeneralEquipment
        Inherits tEquipment
        
        Private p_attribute_type As String
        
        <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Type As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Adds an optional fixedOffs flag to tServiceWithMax.
    ''' </summary>
    Public Class tGOOSEcapabilities
        Inherits tServiceWithMax
        
        ''' <summary>
        ''' False by default and written only once the setter has run.
        ''' </summary>
        Private p_attribute_fixedOffs As Boolean = false
        
        Private p_attribute_fixedOffs_specified As Boolean = false
        
        <System.Xml.Serialization.XmlAttributeAttribute("fixedOffs")>  _
        Public Property FixedOffs As Boolean
            Get
                Return Me.p_attribute_fixedOffs
            End Get
            Set
                Me.p_attribute_fixedOffs = value
                ' Even assigning False causes fixedOffs="false" to be written.
                Me.p_attribute_fixedOffs_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public ReadOnly Property FixedOffsSpecified As Boolean
            Get
                Return Me.p_attribute_fixedOffs_specified
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Adds optional MinTime and MaxTime child elements to tControlBlock, each a
    ''' tDurationInMilliSec that carries its own decimal text and optional unit and multiplier.
    ''' </summary>
    Public Class tGSE
        Inherits tControlBlock
        
        ''' <summary>
        ''' When Nothing, no MinTime element is written; when set, the element holds the nested
        ''' duration's text and attributes.
        ''' </summary>
        Private p_element_mintime As tDurationInMilliSec
        
        ''' <summary>
        ''' Same as MinTime; the two are independent, and nothing here checks that MinTime is less
        ''' than or equal to MaxTime.
        ''' </summary>
        Private p_element_maxtime As tDurationInMilliSec
        
        <System.Xml.Serialization.XmlElementAttribute("MinTime", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property MinTime As tDurationInMilliSec
            Get
                Return Me.p_element_mintime
            End Get
            Set
                Me.p_element_mintime = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("MaxTime", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property MaxTime As tDurationInMilliSec
            Get
                Return Me.p_element_maxtime
            End Get
            Set
                Me.p_element_maxtime = value
            End Set
        End Property
    End Class
End Namespace
