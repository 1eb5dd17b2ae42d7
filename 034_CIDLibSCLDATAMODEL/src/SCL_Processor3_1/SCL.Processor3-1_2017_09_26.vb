' Maps part of the SCL XML vocabulary onto classes that System.Xml.Serialization.XmlSerializer can
' read and write. Each class is one element type, and each non-flag private field backs one
' attribute, one repeated child list or one text node, with the XML name given by the attribute on
' its property. Many optional attributes are paired with a read-only XxxSpecified flag that their
' setter switches on, so a value is written only after something assigns it; deserialization goes
' through the same setters, so attributes found in the input end up flagged. Option Strict Off
' lets implicit narrowing conversions and late binding compile anywhere in this file.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1

    ''' <summary>
    ''' Element identified by the iedName and apName attributes, with an optional redProt enum and
    ''' Address, GSE, SMV and PhysConn children; all other content comes from tUnNaming.
    ''' </summary>
    Public Class tConnectedAP
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tUnNaming

        ''' <summary>
        ''' String attributes here carry no Specified flag because XmlSerializer leaves out an
        ''' attribute whose string is Nothing, so an unassigned name simply produces no attribute.
        ''' </summary>
        Private p_attribute_iedName As String

        Private p_attribute_apName As String

        ''' <summary>
        ''' An enum can never be Nothing, so before any assignment this reads as the enum's zero
        ''' member; only the flag below tells that apart from a deliberate assignment of the same
        ''' member.
        ''' </summary>
        Private p_attribute_redProt As tRedProtEnum

        ''' <summary>
        ''' Switched on by the RedProt setter and never switched off, so once any value has been
        ''' assigned the attribute cannot be dropped again on this instance.
        ''' </summary>
        Private p_attribute_redProt_specified As Boolean = False

        ''' <summary>
        ''' Single optional child; when it is Nothing no Address element is written.
        ''' </summary>
        Private p_element_address As tAddress

        ''' <summary>
        ''' Written as one GSE element per array item, placed directly under this element with no
        ''' wrapper; Nothing writes none. SMV and PhysConn below follow the same rule.
        ''' </summary>
        Private p_element_gse() As tGSE

        Private p_element_smv() As tSMV

        Private p_element_physconn() As tPhysConn

        <System.Xml.Serialization.XmlAttributeAttribute("iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IedName() As String
            Get
                Return p_attribute_iedName
            End Get
            Set(ByVal value As String)
                p_attribute_iedName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("apName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ApName() As String
            Get
                Return p_attribute_apName
            End Get
            Set(ByVal value As String)
                p_attribute_apName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("redProt", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property RedProt() As tRedProtEnum
            Get
                Return p_attribute_redProt
            End Get
            Set(ByVal value As tRedProtEnum)
                p_attribute_redProt = value
                ' Flags the attribute on every assignment, including assignment of the zero
                ' member, which is what separates "set to the first member" from "never set".
                p_attribute_redProt_specified = True
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML, while XmlSerializer still reads a public
        ''' Boolean named after RedProt plus Specified to decide whether RedProt is written. Being
        ''' read-only, it changes only through the RedProt setter.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property RedProtSpecified() As Boolean
            Get
                Return p_attribute_redProt_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Address", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Address() As tAddress
            Get
                Return p_element_address
            End Get
            Set(ByVal value As tAddress)
                p_element_address = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("GSE", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property GSE() As tGSE()
            Get
                Return p_element_gse
            End Get
            Set(ByVal value As tGSE())
                p_element_gse = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("SMV", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SMV() As tSMV()
            Get
                Return p_element_smv
            End Get
            Set(ByVal value As tSMV())
                p_element_smv = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("PhysConn", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property PhysConn() As tPhysConn()
            Get
                Return p_element_physconn
            End Get
            Set(ByVal value As tPhysConn())
                p_element_physconn = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds a single pathName string attribute to whatever tLNodeContainer already carries; it is
    ''' written whenever it is not Nothing.
    ''' </summary>
    Public Class tConnectivityNode
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tLNodeContainer

        Private p_attribute_pathName As String

        <System.Xml.Serialization.XmlAttributeAttribute("pathName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property PathName() As String
            Get
                Return p_attribute_pathName
            End Get
            Set(ByVal value As String)
                p_attribute_pathName = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Abstract base supplying the name attribute and the optional datSet attribute to control
    ''' elements; tControlWithIEDName and tControlWithTriggerOpt below build on it.
    ''' </summary>
    Public MustInherit Class tControl
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tUnNaming

        Private p_attribute_name As String

        Private p_attribute_datSet As String

        ''' <summary>
        ''' Unlike most flags in this file, this one follows the content of the assigned string
        ''' rather than the bare fact of an assignment.
        ''' </summary>
        Private p_attribute_datSet_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Name() As String
            Get
                Return p_attribute_name
            End Get
            Set(ByVal value As String)
                p_attribute_name = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("datSet", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DatSet() As String
            Get
                Return p_attribute_datSet
            End Get
            Set(ByVal value As String)
                p_attribute_datSet = value
                ' Example: DatSet = "DS1" sets the flag to True; a later DatSet = Nothing sets it
                ' back to False, so the attribute is dropped again. This and LnInst in tExtRef are
                ' the only flags in this file that can be cleared.
                p_attribute_datSet_specified = Not String.IsNullOrEmpty(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DatSetSpecified() As Boolean
            Get
                Return p_attribute_datSet_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Abstract base holding ldInst and cbName string attributes and an optional Address child.
    ''' None of its members has a Specified flag, so each is written whenever it is not Nothing.
    ''' </summary>
    Public MustInherit Class tControlBlock
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tUnNaming

        Private p_attribute_ldInst As String

        Private p_attribute_cbName As String

        Private p_element_address As tAddress


        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LdInst() As String
            Get
                Return p_attribute_ldInst
            End Get
            Set(ByVal value As String)
                p_attribute_ldInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("cbName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property CbName() As String
            Get
                Return p_attribute_cbName
            End Get
            Set(ByVal value As String)
                p_attribute_cbName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Address", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Address() As tAddress
            Get
                Return p_element_address
            End Get
            Set(ByVal value As tAddress)
                p_element_address = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Extends tControl with an optional unsigned confRev attribute and a repeated IEDName child
    ''' list.
    ''' </summary>
    Public Class tControlWithIEDName
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tControl

        Private p_attribute_confRev As UInteger

        ''' <summary>
        ''' Stays False until ConfRev is assigned, so a fresh instance reads ConfRev as 0 yet writes
        ''' no confRev attribute.
        ''' </summary>
        Private p_attribute_confRev_specified As Boolean = False


        ''' <summary>
        ''' Each item becomes one IEDName element directly under this element; Nothing writes none.
        ''' </summary>
        Private p_element_iedname() As IEDName

        ''' <summary>
        ''' Bound with no namespace argument, unlike the name and datSet attributes inherited from
        ''' tControl.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("confRev")> _
        Public Property ConfRev() As UInteger
            Get
                Return p_attribute_confRev
            End Get
            Set(ByVal value As UInteger)
                p_attribute_confRev = value
                ' Any assignment, 0 included, marks confRev for output.
                p_attribute_confRev_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ConfRevSpecified() As Boolean
            Get
                Return p_attribute_confRev_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlElementAttribute("IEDName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IEDName() As IEDName()
            Get
                Return p_element_iedname
            End Get
            Set(ByVal value As IEDName())
                p_element_iedname = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Abstract base adding an optional intgPd period and an optional TrgOps child to tControl.
    ''' </summary>
    Public MustInherit Class tControlWithTriggerOpt
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tControl

        ''' <summary>
        ''' The explicit 0 is the value a UInteger starts at anyway; whether intgPd is written
        ''' depends on the flag beside it, not on this value.
        ''' </summary>
        Private p_attribute_intgPd As UInteger = 0

        Private p_attribute_intgPd_specified As Boolean = False

        Private p_element_trgops As tTrgOps

        <System.Xml.Serialization.XmlAttributeAttribute("intgPd")> _
        Public Property IntgPd() As UInteger
            Get
                Return p_attribute_intgPd
            End Get
            Set(ByVal value As UInteger)
                p_attribute_intgPd = value
                ' Assigning 0 still flags the attribute, so intgPd="0" is written rather than
                ' omitted.
                p_attribute_intgPd_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property IntgPdSpecified() As Boolean
            Get
                Return p_attribute_intgPd_specified
            End Get
        End Property

        ''' <summary>
        ''' Single optional child; Nothing writes no TrgOps element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("TrgOps", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property TrgOps() As tTrgOps
            Get
                Return p_element_trgops
            End Get
            Set(ByVal value As tTrgOps)
                p_element_trgops = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Data attribute definition that adds the dchg, qchg and dupd trigger options, a functional
    ''' constraint and ProtNs children to tAbstractDataAttribute.
    ''' </summary>
    Public Class tDA
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tAbstractDataAttribute

        ''' <summary>
        ''' Each trigger option pairs a False default with its own flag, so the three are written
        ''' independently. For example, Dchg = False writes dchg="false", while leaving Dchg
        ''' untouched writes no dchg at all.
        ''' </summary>
        Private p_attribute_dchg As Boolean = False

        Private p_attribute_dchg_specified As Boolean = False

        Private p_attribute_qchg As Boolean = False

        Private p_attribute_qchg_specified As Boolean = False

        Private p_attribute_dupd As Boolean = False

        Private p_attribute_dupd_specified As Boolean = False

        ''' <summary>
        ''' No flag: a value-type enum with nothing to suppress it is always written, and it reads
        ''' as the enum's zero member until assigned.
        ''' </summary>
        Private p_attribute_fc As tFCEnum

        Private p_element_protns() As tProtNs

        <System.Xml.Serialization.XmlAttributeAttribute("dchg")> _
        Public Property Dchg() As Boolean
            Get
                Return p_attribute_dchg
            End Get
            Set(ByVal value As Boolean)
                p_attribute_dchg = value
                ' Marks dchg for output whatever Boolean is assigned.
                p_attribute_dchg_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DchgSpecified() As Boolean
            Get
                Return p_attribute_dchg_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("qchg")> _
        Public Property Qchg() As Boolean
            Get
                Return p_attribute_qchg
            End Get
            Set(ByVal value As Boolean)
                p_attribute_qchg = value
                ' Same rule as Dchg: any assignment, False included, makes qchg appear in the
                ' output.
                p_attribute_qchg_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property QchgSpecified() As Boolean
            Get
                Return p_attribute_qchg_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("dupd")> _
        Public Property Dupd() As Boolean
            Get
                Return p_attribute_dupd
            End Get
            Set(ByVal value As Boolean)
                p_attribute_dupd = value
                ' Same rule as Dchg and Qchg, applied to dupd.
                p_attribute_dupd_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DupdSpecified() As Boolean
            Get
                Return p_attribute_dupd_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("fc", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Fc() As tFCEnum
            Get
                Return p_attribute_fc
            End Get
            Set(ByVal value As tFCEnum)
                p_attribute_fc = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated ProtNs children, written as sibling elements in array order; Nothing writes
        ''' none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ProtNs", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ProtNs() As tProtNs()
            Get
                Return p_element_protns
            End Get
            Set(ByVal value As tProtNs())
                p_element_protns = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Instance value of a data attribute: a name, optional sAddr, valKind, ix and valImport
    ''' attributes, and any number of Val children.
    ''' </summary>
    Public Class tDAI
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tUnNaming

        Private p_attribute_name As String

        ''' <summary>
        ''' Has no flag and, unlike name, no namespace argument; written whenever it is not Nothing.
        ''' </summary>
        Private p_attribute_sAddr As String

        Private p_attribute_valKind As tValKindEnum

        Private p_attribute_valKind_specified As Boolean = False

        ''' <summary>
        ''' Starts at 0 and reaches the output only through IxSpecified, so an index of 0 that was
        ''' really assigned stays distinct from no index at all.
        ''' </summary>
        Private p_attribute_ix As UInteger

        Private p_attribute_ix_specified As Boolean = False

        ''' <summary>
        ''' A Boolean cannot be Nothing, so the flag below is the only record of whether valImport
        ''' was given.
        ''' </summary>
        Private p_attribute_valImport As Boolean

        Private p_attribute_valImport_specified As Boolean = False

        Private p_element_val() As tVal

        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Name() As String
            Get
                Return p_attribute_name
            End Get
            Set(ByVal value As String)
                p_attribute_name = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("sAddr")> _
        Public Property SAddr() As String
            Get
                Return p_attribute_sAddr
            End Get
            Set(ByVal value As String)
                p_attribute_sAddr = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("valKind", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ValKind() As tValKindEnum
            Get
                Return p_attribute_valKind
            End Get
            Set(ByVal value As tValKindEnum)
                p_attribute_valKind = value
                ' Any assignment flags valKind, including one that stores the enum's zero member.
                p_attribute_valKind_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ValKindSpecified() As Boolean
            Get
                Return p_attribute_valKind_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("ix")> _
        Public Property Ix() As UInteger
            Get
                Return p_attribute_ix
            End Get
            Set(ByVal value As UInteger)
                p_attribute_ix = value
                ' Flags ix on every assignment, including ix = 0.
                p_attribute_ix_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property IxSpecified() As Boolean
            Get
                Return p_attribute_ix_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("valImport")> _
        Public Property ValImport() As Boolean
            Get
                Return p_attribute_valImport
            End Get
            Set(ByVal value As Boolean)
                p_attribute_valImport = value
                ' Assigning False still flags the attribute, giving valImport="false" in the
                ' output.
                p_attribute_valImport_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ValImportSpecified() As Boolean
            Get
                Return p_attribute_valImport_specified
            End Get
        End Property

        ''' <summary>
        ''' Repeated Val children in array order; Nothing writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Val", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Val() As tVal()
            Get
                Return p_element_val
            End Get
            Set(ByVal value As tVal())
                p_element_val = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Named data set whose members are the FCDA children; array order is the order in which they
    ''' are written.
    ''' </summary>
    Public Class tDataSet
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tUnNaming

        Private p_attribute_name As String

        ''' <summary>
        ''' Nothing writes no FCDA elements; a data set with no members keeps only its name
        ''' attribute.
        ''' </summary>
        Private p_element_fcda() As tFCDA

        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Name() As String
            Get
                Return p_attribute_name
            End Get
            Set(ByVal value As String)
                p_attribute_name = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("FCDA", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property FCDA() As tFCDA()
            Get
                Return p_element_fcda
            End Get
            Set(ByVal value As tFCDA())
                p_element_fcda = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Container for the type definitions. It has no base class and no attributes, only four
    ''' repeated child lists, each written as sibling elements.
    ''' </summary>
    Public Class tDataTypeTemplates

        ''' <summary>
        ''' Four separate arrays cannot record how the four kinds of child were interleaved in the
        ''' input; on output each kind is written as one consecutive run.
        ''' </summary>
        Private p_element_lnodetype() As tLNodeType

        Private p_element_dotype() As tDOType

        Private p_element_datype() As tDAType

        Private p_element_enumtype() As tEnumType

        <System.Xml.Serialization.XmlElementAttribute("LNodeType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LNodeType() As tLNodeType()
            Get
                Return p_element_lnodetype
            End Get
            Set(ByVal value As tLNodeType())
                p_element_lnodetype = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DOType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DOType() As tDOType()
            Get
                Return p_element_dotype
            End Get
            Set(ByVal value As tDOType())
                p_element_dotype = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DAType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DAType() As tDAType()
            Get
                Return p_element_datype
            End Get
            Set(ByVal value As tDAType())
                p_element_datype = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("EnumType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property EnumType() As tEnumType()
            Get
                Return p_element_enumtype
            End Get
            Set(ByVal value As tEnumType())
                p_element_enumtype = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Type definition under tIDNaming that adds an optional iedType attribute and repeated BDA and
    ''' ProtNs children.
    ''' </summary>
    Public Class tDAType
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tIDNaming

        ''' <summary>
        ''' Initialised to an empty string rather than Nothing, so reading IedType never yields a
        ''' null reference; output is decided by the flag, not by this content.
        ''' </summary>
        Private p_attribute_iedType As String = ""

        Private p_attribute_iedType_specified As Boolean = False

        Private p_element_bda() As tBDA

        Private p_element_protns() As tProtNs

        <System.Xml.Serialization.XmlAttributeAttribute("iedType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IedType() As String
            Get
                Return p_attribute_iedType
            End Get
            Set(ByVal value As String)
                p_attribute_iedType = value
                ' Flags iedType on every assignment, whatever string is stored.
                p_attribute_iedType_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property IedTypeSpecified() As Boolean
            Get
                Return p_attribute_iedType_specified
            End Get
        End Property

        ''' <summary>
        ''' BDA and ProtNs are separate arrays, so each is written as its own run of sibling
        ''' elements.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("BDA", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property BDA() As tBDA()
            Get
                Return p_element_bda
            End Get
            Set(ByVal value As tBDA())
                p_element_bda = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("ProtNs", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ProtNs() As tProtNs()
            Get
                Return p_element_protns
            End Get
            Set(ByVal value As tProtNs())
                p_element_protns = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Data object declaration with name, type and accessControl strings and an optional transient
    ''' Boolean.
    ''' </summary>
    Public Class tDO
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tUnNaming

        Private p_attribute_name As String

        ''' <summary>
        ''' Kept as a plain string; nothing in this class looks the name up among the type
        ''' templates.
        ''' </summary>
        Private p_attribute_type As String

        Private p_attribute_accessControl As String

        ''' <summary>
        ''' Starts False with its flag off, so transient is absent from the output until Transient
        ''' is assigned.
        ''' </summary>
        Private p_attribute_transient As Boolean = False

        Private p_attribute_transient_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Name() As String
            Get
                Return p_attribute_name
            End Get
            Set(ByVal value As String)
                p_attribute_name = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Type() As String
            Get
                Return p_attribute_type
            End Get
            Set(ByVal value As String)
                p_attribute_type = value
            End Set
        End Property

        ''' <summary>
        ''' Carries no namespace argument, unlike name and type.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("accessControl")> _
        Public Property AccessControl() As String
            Get
                Return p_attribute_accessControl
            End Get
            Set(ByVal value As String)
                p_attribute_accessControl = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("transient")> _
        Public Property Transient() As Boolean
            Get
                Return p_attribute_transient
            End Get
            Set(ByVal value As Boolean)
                p_attribute_transient = value
                ' Any assignment flags transient, False included.
                p_attribute_transient_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property TransientSpecified() As Boolean
            Get
                Return p_attribute_transient_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Instance of a data object: a name, an optional ix and accessControl, and nested SDI and DAI
    ''' children that together form a tree of instance values.
    ''' </summary>
    Public Class tDOI
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tUnNaming

        Private p_attribute_name As String

        ''' <summary>
        ''' Starts at 0 and is written only once IxSpecified is True.
        ''' </summary>
        Private p_attribute_ix As UInteger

        Private p_attribute_ix_specified As Boolean = False

        Private p_attribute_accessControl As String

        ''' <summary>
        ''' SDI and DAI are two separate arrays, so the order in which they were mixed in the input
        ''' is lost; on output each kind is written as one consecutive run.
        ''' </summary>
        Private p_element_sdi() As tSDI

        Private p_element_dai() As tDAI

        <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Name() As String
            Get
                Return p_attribute_name
            End Get
            Set(ByVal value As String)
                p_attribute_name = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("ix")> _
        Public Property Ix() As UInteger
            Get
                Return p_attribute_ix
            End Get
            Set(ByVal value As UInteger)
                p_attribute_ix = value
                ' Flags ix on every assignment, including 0.
                p_attribute_ix_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property IxSpecified() As Boolean
            Get
                Return p_attribute_ix_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("accessControl")> _
        Public Property AccessControl() As String
            Get
                Return p_attribute_accessControl
            End Get
            Set(ByVal value As String)
                p_attribute_accessControl = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("SDI", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SDI() As tSDI()
            Get
                Return p_element_sdi
            End Get
            Set(ByVal value As tSDI())
                p_element_sdi = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DAI", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DAI() As tDAI()
            Get
                Return p_element_dai
            End Get
            Set(ByVal value As tDAI())
                p_element_dai = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Data object type under tIDNaming with an optional iedType, a cdc string and repeated SDO and
    ''' DA children.
    ''' </summary>
    Public Class tDOType
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tIDNaming

        ''' <summary>
        ''' Same pattern as tDAType: an empty initial string that stays unwritten until IedType is
        ''' assigned.
        ''' </summary>
        Private p_attribute_iedType As String = ""

        Private p_attribute_iedType_specified As Boolean = False

        Private p_attribute_cdc As String

        ''' <summary>
        ''' As with SDI and DAI in tDOI, keeping SDO and DA in separate arrays loses any
        ''' interleaving between them and writes each kind as one consecutive run.
        ''' </summary>
        Private p_element_sdo() As tSDO
        Private p_element_da() As tDA

        <System.Xml.Serialization.XmlAttributeAttribute("iedType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IedType() As String
            Get
                Return p_attribute_iedType
            End Get
            Set(ByVal value As String)
                p_attribute_iedType = value
                ' Flags iedType on every assignment.
                p_attribute_iedType_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property IedTypeSpecified() As Boolean
            Get
                Return p_attribute_iedType_specified
            End Get
        End Property

        ''' <summary>
        ''' Written whenever it is not Nothing, since it has no flag.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("cdc", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Cdc() As String
            Get
                Return p_attribute_cdc
            End Get
            Set(ByVal value As String)
                p_attribute_cdc = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("SDO", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SDO() As tSDO()
            Get
                Return p_element_sdo
            End Get
            Set(ByVal value As tSDO())
                p_element_sdo = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DA", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DA() As tDA()
            Get
                Return p_element_da
            End Get
            Set(ByVal value As tDA())
                p_element_da = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Duration held as element text: Value is the decimal content, with optional unit and
    ''' multiplier attributes. It has no base class, unlike tDurationInSec below.
    ''' </summary>
    Public Class tDurationInMilliSec

        ''' <summary>
        ''' Unlike most string attributes here, unit has its own flag, so even a Nothing assignment
        ''' switches the flag on.
        ''' </summary>
        Private p_attribute_unit As String

        Private p_attribute_unit_specified As Boolean = False

        ''' <summary>
        ''' Reads as the enum's zero member until assigned; only the flag below decides whether it
        ''' is written.
        ''' </summary>
        Private p_attribute_multiplier As tUnitMultiplierEnum

        Private p_attribute_multiplier_specified As Boolean = False

        ''' <summary>
        ''' No flag: the text content is always written, as 0 on a fresh instance.
        ''' </summary>
        Private p_element_value As Decimal

        <System.Xml.Serialization.XmlAttributeAttribute("unit")> _
        Public Property Unit() As String
            Get
                Return p_attribute_unit
            End Get
            Set(ByVal value As String)
                p_attribute_unit = value
                ' Example: setting Value = 250 and Unit = "s" writes unit="s" and the text 250,
                ' with no multiplier attribute because Multiplier was never assigned.
                p_attribute_unit_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property UnitSpecified() As Boolean
            Get
                Return p_attribute_unit_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("multiplier", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Multiplier() As tUnitMultiplierEnum
            Get
                Return p_attribute_multiplier
            End Get
            Set(ByVal value As tUnitMultiplierEnum)
                p_attribute_multiplier = value
                p_attribute_multiplier_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property MultiplierSpecified() As Boolean
            Get
                Return p_attribute_multiplier_specified
            End Get
        End Property

        ''' <summary>
        ''' XmlText makes Value the element's character content instead of a child element or
        ''' attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()> _
        Public Property Value() As Decimal
            Get
                Return p_element_value
            End Get
            Set(ByVal value As Decimal)
                p_element_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Overrides Unit, Multiplier and MultiplierSpecified from tValueWithUnit with its own backing
    ''' fields. It declares no UnitSpecified, so a unit that is not Nothing is written whenever it
    ''' is set.
    ''' </summary>
    Public Class tDurationInSec
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tValueWithUnit

        Private p_attribute_unit As String

        ''' <summary>
        ''' Starts at tUnitMultiplierEnum.None; because the flag stays False until the setter runs,
        ''' this default is what a reader sees but not what gets written.
        ''' </summary>
        Private p_attribute_multiplier As tUnitMultiplierEnum = tUnitMultiplierEnum.None

        Private p_attribute_multiplier_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("unit")> _
        Public Overrides Property Unit() As String
            Get
                Return p_attribute_unit
            End Get
            Set(ByVal value As String)
                p_attribute_unit = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("multiplier", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Overrides Property Multiplier() As tUnitMultiplierEnum
            Get
                Return p_attribute_multiplier
            End Get
            Set(ByVal value As tUnitMultiplierEnum)
                p_attribute_multiplier = value
                ' Any assignment, None included, switches the flag on and puts multiplier in the
                ' output.
                p_attribute_multiplier_specified = True
            End Set
        End Property

        ''' <summary>
        ''' Virtual dispatch makes this override the flag that is consulted for instances of this
        ''' class, in place of any flag the base class keeps.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Overrides ReadOnly Property MultiplierSpecified() As Boolean
            Get
                Return p_attribute_multiplier_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Enumeration definition under tIDNaming whose allowed values are the EnumVal children,
    ''' written in array order.
    ''' </summary>
    Public Class tEnumType
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tIDNaming

        Private p_element_enumval() As tEnumVal

        <System.Xml.Serialization.XmlElementAttribute("EnumVal", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property EnumVal() As tEnumVal()
            Get
                Return p_element_enumval
            End Get
            Set(ByVal value As tEnumVal())
                p_element_enumval = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One enumeration entry: an integer ord attribute, an optional desc and the entry text.
    ''' </summary>
    Public Class tEnumVal
        ''' <summary>
        ''' Has no flag, so as a value type it is always written, as 0 when never assigned; two
        ''' entries left unassigned would both carry ord 0.
        ''' </summary>
        Private p_attribute_ord As Integer

        ''' <summary>
        ''' Empty initial string that is written only once Desc has been assigned.
        ''' </summary>
        Private p_attribute_desc As String = ""

        Private p_attribute_desc_specified As Boolean = False

        Private p_element_value As String

        <System.Xml.Serialization.XmlAttributeAttribute("ord")> _
        Public Property Ord() As Integer
            Get
                Return p_attribute_ord
            End Get
            Set(ByVal value As Integer)
                p_attribute_ord = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("desc")> _
        Public Property Desc() As String
            Get
                Return p_attribute_desc
            End Get
            Set(ByVal value As String)
                p_attribute_desc = value
                ' Flags desc on every assignment, including assignment of an empty string.
                p_attribute_desc_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return p_attribute_desc_specified
            End Get
        End Property

        ''' <summary>
        ''' Value is the element's text, typed as the XML Schema normalizedString type, which
        ''' excludes carriage return, line feed and tab characters.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="normalizedString")> _
        Public Property Value() As String
            Get
                Return p_element_value
            End Get
            Set(ByVal value As String)
                p_element_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds no members; all of its content comes from tAbstractEqFuncSubFunc, and the separate type
    ''' is what sets it apart from tEqSubFunction.
    ''' </summary>
    Public Class tEqFunction
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tAbstractEqFuncSubFunc

    End Class

    ''' <summary>
    ''' Also adds no members; it differs from tEqFunction only in being a distinct type over the
    ''' same base.
    ''' </summary>
    Public Class tEqSubFunction
        Inherits CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tAbstractEqFuncSubFunc

    End Class

    ''' <summary>
    ''' Abstract equipment base that adds one optional virtual Boolean to tPowerSystemResource.
    ''' </summary>
    Public MustInherit Class tEquipment
        Inherits tPowerSystemResource

        ''' <summary>
        ''' False default with its own flag, so virtual is absent until assigned and virtual="false"
        ''' is written once False is assigned explicitly.
        ''' </summary>
        Private p_attribute_virtual As Boolean = False

        Private p_attribute_virtual_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("virtual")> _
        Public Property Virtual() As Boolean
            Get
                Return p_attribute_virtual
            End Get
            Set(ByVal value As Boolean)
                p_attribute_virtual = value
                p_attribute_virtual_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property VirtualSpecified() As Boolean
            Get
                Return p_attribute_virtual_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Abstract container base with repeated PowerTransformer and GeneralEquipment children and no
    ''' attributes of its own.
    ''' </summary>
    Public MustInherit Class tEquipmentContainer
        Inherits tPowerSystemResource

        ''' <summary>
        ''' The two arrays are written as two consecutive runs of sibling elements, and Nothing in
        ''' either writes no elements of that kind.
        ''' </summary>
        Private p_element_powertransformer() As tPowerTransformer

        Private p_element_generalequipment() As tGeneralEquipment

        <System.Xml.Serialization.XmlElementAttribute("PowerTransformer", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property PowerTransformer() As tPowerTransformer()
            Get
                Return p_element_powertransformer
            End Get
            Set(ByVal value As tPowerTransformer())
                p_element_powertransformer = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("GeneralEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property GeneralEquipment() As tGeneralEquipment()
            Get
                Return p_element_generalequipment
            End Get
            Set(ByVal value As tGeneralEquipment())
                p_element_generalequipment = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' External reference with no base class, so it declares its own desc and Private children. Its
    ''' attributes split into target address parts (iedName through daName), an internal address, an
    ''' optional service type and the src-prefixed attributes.
    ''' </summary>
    Public Class tExtRef
        ''' <summary>
        ''' Empty initial string that is written only once Desc has been assigned.
        ''' </summary>
        Private p_attribute_desc As String = ""

        Private p_attribute_desc_specified As Boolean = False

        Private p_attribute_iedName As String

        Private p_attribute_ldInst As String

        Private p_attribute_prefix As String

        Private p_attribute_lnClass As String

        ''' <summary>
        ''' lnInst is the only string attribute here whose flag depends on content; see the LnInst
        ''' setter.
        ''' </summary>
        Private p_attribute_lnInst As String

        Private p_attribute_lnInst_specified As Boolean = False

        Private p_attribute_doName As String

        Private p_attribute_daName As String

        ''' <summary>
        ''' Bound without a namespace argument, unlike the address attributes around it.
        ''' </summary>
        Private p_attribute_intAddr As String

        ''' <summary>
        ''' Enum value with a flag, so it is omitted until ServiceType is assigned and written even
        ''' when set to the zero member.
        ''' </summary>
        Private p_attribute_serviceType As tServiceType

        Private p_attribute_serviceType_specified As Boolean = False

        Private p_attribute_srcLDInst As String

        Private p_attribute_srcPrefix As String

        Private p_attribute_srcLNClass As String

        Private p_attribute_srcLNInst As String

        Private p_attribute_srcCBName As String

        Private p_element_private() As tPrivate

        <System.Xml.Serialization.XmlAttributeAttribute("desc")> _
        Public Property Desc() As String
            Get
                Return p_attribute_desc
            End Get
            Set(ByVal value As String)
                p_attribute_desc = value
                ' Flags desc on every assignment, including an empty string.
                p_attribute_desc_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return p_attribute_desc_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IedName() As String
            Get
                Return p_attribute_iedName
            End Get
            Set(ByVal value As String)
                p_attribute_iedName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LdInst() As String
            Get
                Return p_attribute_ldInst
            End Get
            Set(ByVal value As String)
                p_attribute_ldInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Prefix() As String
            Get
                Return p_attribute_prefix
            End Get
            Set(ByVal value As String)
                p_attribute_prefix = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LnClass() As String
            Get
                Return p_attribute_lnClass
            End Get
            Set(ByVal value As String)
                p_attribute_lnClass = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LnInst() As String
            Get
                Return p_attribute_lnInst
            End Get
            Set(ByVal value As String)
                p_attribute_lnInst = value
                ' Example: LnInst = "1" sets the flag to True; LnInst = Nothing or an empty string
                ' sets it to False, so lnInst is dropped from the output.
                p_attribute_lnInst_specified = Not String.IsNullOrEmpty(value)
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property LnInstSpecified() As Boolean
            Get
                Return p_attribute_lnInst_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("doName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DoName() As String
            Get
                Return p_attribute_doName
            End Get
            Set(ByVal value As String)
                p_attribute_doName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("daName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DaName() As String
            Get
                Return p_attribute_daName
            End Get
            Set(ByVal value As String)
                p_attribute_daName = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("intAddr")> _
        Public Property IntAddr() As String
            Get
                Return p_attribute_intAddr
            End Get
            Set(ByVal value As String)
                p_attribute_intAddr = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("serviceType", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ServiceType() As tServiceType
            Get
                Return p_attribute_serviceType
            End Get
            Set(ByVal value As tServiceType)
                p_attribute_serviceType = value
                p_attribute_serviceType_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ServiceTypeSpecified() As Boolean
            Get
                Return p_attribute_serviceType_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("srcLDInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SrcLDInst() As String
            Get
                Return p_attribute_srcLDInst
            End Get
            Set(ByVal value As String)
                p_attribute_srcLDInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("srcPrefix", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SrcPrefix() As String
            Get
                Return p_attribute_srcPrefix
            End Get
            Set(ByVal value As String)
                p_attribute_srcPrefix = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("srcLNClass", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SrcLNClass() As String
            Get
                Return p_attribute_srcLNClass
            End Get
            Set(ByVal value As String)
                p_attribute_srcLNClass = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("srcLNInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SrcLNInst() As String
            Get
                Return p_attribute_srcLNInst
            End Get
            Set(ByVal value As String)
                p_attribute_srcLNInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("srcCBName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SrcCBName() As String
            Get
                Return p_attribute_srcCBName
            End Get
            Set(ByVal value As String)
                p_attribute_srcCBName = value
            End Set
        End Property

        ''' <summary>
        ''' The XML element name comes from the attribute argument, so the property name can differ
        ''' from it; Private is a reserved word in Visual Basic. Each array item becomes one Private
        ''' element, and Nothing writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Private", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Private_elem() As tPrivate()
            Get
                Return p_element_private
            End Get
            Set(ByVal value As tPrivate())
                p_element_private = value
            End Set
        End Property
    End Class
End Namespace
