' Defines XmlSerializer-mapped classes in the SCL namespace for logical nodes, data type
' templates, and the instance tree of data objects and attributes. tDataTypeTemplates holds arrays
' of tLNodeType, tDOType, tDAType and tEnumType. A tLNodeType lists tDO entries, a tDOType mixes
' tDA and tSDO items, and a tDAType lists tBDA entries. Instance values nest as tDOI and tSDI
' holding tDAI or tSDI items, and each tDAI carries tVal entries. Optional attributes follow one
' pattern: a property setter raises a matching XmlIgnore'd Specified flag, and XmlSerializer
' writes the attribute only while that flag is True.
Namespace SCL_Exporter.SCL_Processor1_4
    ''' <summary>
    ''' Refers to a logical node by its identifying attributes. Every field is a plain string with
    ''' no Specified flag, so each one is written on every serialization, and a field left empty
    ''' still appears as an empty attribute.
    ''' </summary>
    <Serializable(),
       System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLNode
        Inherits tUnNaming

        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", DataType:="normalizedString")>
        Public Instance As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("lnClass")>
        Public [Class] As String = String.Empty

        ''' <summary>
        ''' Defaults to "None" rather than empty, so an untouched instance writes iedName="None".
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("iedName", DataType:="normalizedString")>
        Public IEDName As String = "None"

        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", DataType:="normalizedString")>
        Public LogicalDeviceInstance As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("prefix", DataType:="normalizedString")>
        Public Prefix As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("lnType", DataType:="normalizedString")>
        Public [Type] As String = String.Empty

    End Class

    ''' <summary>
    ''' Adds control blocks, a log and instance attributes to tAnyLN. Single-valued elements left
    ''' Nothing are not written. The arrays become repeated sibling elements with no wrapper
    ''' element.
    ''' </summary>
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLN0
        Inherits tAnyLN

        <System.Xml.Serialization.XmlElementAttribute("GSEControl")>
        Public GSEControls() As tGSEControl

        <System.Xml.Serialization.XmlElementAttribute("SampledValueControl")>
        Public SampledValueControls() As tSampledValueControl

        <System.Xml.Serialization.XmlElementAttribute("SettingControl")>
        Public SettingControl As tSettingControl

        <System.Xml.Serialization.XmlElementAttribute("SCLControl")>
        Public SCLControl As tSCLControl

        <System.Xml.Serialization.XmlElementAttribute("Log")>
        Public Log As tLog

        <System.Xml.Serialization.XmlAttributeAttribute("inst", DataType:="normalizedString")>
        Public Instance As String = String.Empty
        ''' <summary>
        ''' Defaults to LLN0, so a newly built instance writes that class without any assignment.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("lnClass")>
        Public [Class] As String = "LLN0"

    End Class

    ''' <summary>
    ''' Empty subclass whose XmlRoot lets a tLN0 be serialized or read as a top-level element named
    ''' after the class, in the SCL namespace. AnonymousType keeps it from becoming a separate named
    ''' schema type.
    ''' </summary>
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True),
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)>
    Public Class LN0
        Inherits tLN0
    End Class

    ''' <summary>
    ''' Can serve as a document root named DataTypeTemplates. Each array writes one element per
    ''' entry directly under the root, and an array left Nothing writes no elements.
    ''' </summary>
    <Serializable(),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"),
 System.Xml.Serialization.XmlRootAttribute("DataTypeTemplates", [Namespace]:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)>
    Public Class tDataTypeTemplates

        <System.Xml.Serialization.XmlElementAttribute("LNodeType")>
        Public LNodeTypes() As tLNodeType

        <System.Xml.Serialization.XmlElementAttribute("DOType")>
        Public DOTypes() As tDOType

        <System.Xml.Serialization.XmlElementAttribute("DAType")>
        Public DATypes() As tDAType

        <System.Xml.Serialization.XmlElementAttribute("EnumType")>
        Public EnumTypes() As tEnumType
    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDAType
        Inherits tIDNaming

        <System.Xml.Serialization.XmlElementAttribute("BDA")>
        Public BDAs() As tBDA

        ''' <summary>
        ''' The setter ties the flag to the value. A non-empty string marks iedType for output,
        ''' while empty or Nothing clears the flag so the attribute is omitted. For example, IEDType
        ''' = "A" followed by IEDType = "" leaves IEDTypeSpecified False and writes no iedType.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("iedType", DataType:="normalizedString")>
        Public Property IEDType() As String
            Set(value As String)
                IEDTypeSpecified = Not String.IsNullOrEmpty(value)
                m_IEDType = Value
            End Set
            Get
                Return m_IEDType
            End Get
        End Property
        Private m_IEDType As String = String.Empty

        ''' <summary>
        ''' XmlSerializer reads this flag by the XxxSpecified naming convention to decide whether
        ''' iedType is written, and XmlIgnore keeps the flag itself out of the XML. Assigning the
        ''' flag directly after the setter overrides the setter's decision.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public IEDTypeSpecified As Boolean = False

    End Class
    '6.2 Data type construction and DA element
    '============================================================================================================
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tBDA
        Inherits tAbstractDataAttribute
    End Class
    '6.3 A name for instances of data
    '    Naming and identifiers formal definitions  - name for a named object
    '6.3.2 Generic classes for NAME_OBJECT_CLASS	
    '============================================================================================================
    <Serializable(),
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDO

        Inherits tUnNaming

        ''' <summary>
        ''' A plain field, so name is always written, appearing as name="" when left empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("type", DataType:="normalizedString")>
        Public [Type] As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("accessControl", DataType:="normalizedString")>
        Public Property AccessControl() As String
            Set(value As String)
                AccessControlSpecified = Not String.IsNullOrEmpty(value)
                m_AccessControl = [Value]
            End Set
            Get
                Return m_AccessControl
            End Get
        End Property
        Private m_AccessControl As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public AccessControlSpecified As Boolean = False

        ''' <summary>
        ''' Unlike the string properties, any assignment sets TransientSpecified, including False.
        ''' An explicit False is therefore written as transient="false", while an instance never
        ''' assigned omits the attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("transient")>
        Public Property Transient() As Boolean
            Set(value As Boolean)
                TransientSpecified = True
                m_Transient = Value
            End Set
            Get
                Return m_Transient
            End Get
        End Property
        Private m_Transient As Boolean = False

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public TransientSpecified As Boolean = False

    End Class
    '6.3.5 Instance of data
    '=============================================================================================================
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDAI
        Inherits tUnNaming

        ''' <summary>
        ''' Each tVal becomes its own Val child element, and a Nothing array writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Val")>
        Public Values() As tVal

        <System.Xml.Serialization.XmlAttributeAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("sAddr", DataType:="normalizedString")>
        Public Property sAddr() As String
            Set(value As String)
                sAddrSpecified = Not String.IsNullOrEmpty(value)
                m_sAddr = [Value]
            End Set
            Get
                Return m_sAddr
            End Get
        End Property
        Private m_sAddr As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public sAddrSpecified As Boolean = False

        ''' <summary>
        ''' The getter returns Setting even when valKind was never assigned or read. Check
        ''' ValueKindSpecified to tell a real Setting from the default.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("valKind")>
        Public Property ValueKind() As tValKindEnum
            Set(value As tValKindEnum)
                ValueKindSpecified = True
                m_ValueKind = Value
            End Set
            Get
                Return m_ValueKind
            End Get
        End Property
        Private m_ValueKind As tValKindEnum = tValKindEnum.Setting

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ValueKindSpecified As Boolean = False

        ''' <summary>
        ''' Index 0 is a valid value: assigning 0 still sets DataIndexSpecified and writes ix="0".
        ''' Only an instance never assigned omits ix.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("ix")>
        Public Property DataIndex() As UInteger
            Set(value As UInteger)
                DataIndexSpecified = True
                m_DataIndex = Value
            End Set
            Get
                Return m_DataIndex
            End Get
        End Property
        Private m_DataIndex As UInteger = 0

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public DataIndexSpecified As Boolean = False

    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tSDI
        Inherits tUnNaming

        ''' <summary>
        ''' The element name selects the runtime type when reading: DAI maps to tDAI and SDI maps to
        ''' tSDI. When writing, the runtime type selects the name. An item of any other tUnNaming
        ''' subclass cannot be mapped and makes serialization fail. Because SDI maps back to this
        ''' class, SDI elements can nest to any depth.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DAI", GetType(tDAI)),
         System.Xml.Serialization.XmlElementAttribute("SDI", GetType(tSDI))>
        Public Items() As tUnNaming

        <System.Xml.Serialization.XmlAttributeAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("ix")>
        Public Property DataIndex() As UInteger
            Set(value As UInteger)
                DataIndexSpecified = True
                m_DataIndex = Value
            End Set
            Get
                Return m_DataIndex
            End Get
        End Property
        Private m_DataIndex As UInteger = 0

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public DataIndexSpecified As Boolean = False
    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDOI
        Inherits tUnNaming

        ''' <summary>
        ''' Uses the same DAI/SDI mapping as tSDI.Items, so a data object instance can hold
        ''' attribute values directly or through nested SDI levels.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DAI", GetType(tDAI)),
         System.Xml.Serialization.XmlElementAttribute("SDI", GetType(tSDI))>
        Public Items() As tUnNaming

        <System.Xml.Serialization.XmlAttributeAttribute("name", DataType:="Name")>
        Public Name As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("ix")>
        Public Property DataIndex() As UInteger
            Set(value As UInteger)
                DataIndexSpecified = True
                m_DataIndex = Value
            End Set
            Get
                Return m_DataIndex
            End Get
        End Property
        Private m_DataIndex As UInteger = 0

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public DataIndexSpecified As Boolean = False

        ''' <summary>
        ''' The flag follows the value, not the assignment. Assigning Nothing or "" after a real
        ''' value removes accessControl from the output again.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("accessControl", DataType:="normalizedString")>
        Public Property AccessControl() As String
            Set(value As String)
                AccessControlSpecified = Not String.IsNullOrEmpty(value)
                m_AccessControl = Value
            End Set
            Get
                Return m_AccessControl
            End Get
        End Property
        Private m_AccessControl As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public AccessControlSpecified As Boolean = False

    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tSDO
        Inherits tNaming

        <System.Xml.Serialization.XmlAttributeAttribute("type", DataType:="normalizedString")>
        Public [Type] As String = String.Empty
    End Class
    '6.3.6 Definition for instance of attribute
    '============================================================================================================
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDA
        Inherits tAbstractDataAttribute

        ''' <summary>
        ''' DefaultValue(False) makes XmlSerializer skip the attribute while it is False, so only
        ''' True flags appear in the output. These three Booleans use this instead of the Specified
        ''' flags used elsewhere.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("dchg"),
         System.ComponentModel.DefaultValueAttribute(False)>
        Public DataChange As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("qchg"),
         System.ComponentModel.DefaultValueAttribute(False)>
        Public QualityChange As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("dupd"),
         System.ComponentModel.DefaultValueAttribute(False)>
        Public DataUpdate As Boolean = False

        ''' <summary>
        ''' Has no Specified flag and no DefaultValue, so fc is always written, using the enum's
        ''' default value when never assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("fc")>
        Public FunctionalConstraint As tFCEnum
    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tDOType
        Inherits tIDNaming

        ''' <summary>
        ''' DA maps to tDA and SDO maps to tSDO in both directions. Any other tBaseElement subclass
        ''' placed here cannot be written.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("DA", GetType(tDA)),
         System.Xml.Serialization.XmlElementAttribute("SDO", GetType(tSDO))>
        Public Items() As tBaseElement

        <System.Xml.Serialization.XmlAttributeAttribute("iedType", DataType:="normalizedString")>
        Public Property IEDType() As String
            Set(value As String)
                IEDTypeSpecified = Not String.IsNullOrEmpty(value)
                m_IEDType = Value
            End Set
            Get
                Return m_IEDType
            End Get
        End Property
        Private m_IEDType As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public IEDTypeSpecified As Boolean = False

        ''' <summary>
        ''' A plain field, so cdc is written even when empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("cdc")>
        Public CDC As String = String.Empty
    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLNodeType
        Inherits tIDNaming

        <System.Xml.Serialization.XmlElementAttribute("DO")>
        Public DOs() As tDO

        ''' <summary>
        ''' Same flag pattern as the other iedType properties: only a non-empty value is written.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("iedType", DataType:="normalizedString")>
        Public Property iedType() As [String]
            Set(value As [String])
                iedTypeSpecified = Not String.IsNullOrEmpty(value)
                m_iedType = Value
            End Set
            Get
                Return m_iedType
            End Get
        End Property
        Private m_iedType As [String] = [String].Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public iedTypeSpecified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("lnClass")>
        Public [Class] As String = String.Empty

    End Class

End Namespace
