' Defines the shared base classes and small value types that the SCL element classes build on for
' XmlSerializer. tBaseElement is the common root. Its long XmlInclude list registers derived
' element classes, so members typed as tBaseElement or an abstract subclass can be written and
' read polymorphically. Its Any and AnyAttr members collect child elements and attributes that no
' mapped member matches. tAnyContentFromOtherNamespace gives tText, tPrivate, tLog, tAccessControl
' and tHitem free-form content. Optional attributes use a property whose setter raises a Specified
' flag that XmlSerializer checks before writing. String properties raise it only for non-empty
' values, while numeric and Boolean ones raise it on every assignment.
Namespace SCL_Exporter.SCL_Processor1_4
    '5.2 Naming and identifiers - Abstract classes
    '6.3.1 Generic classes for NAME_OBJECT_CLASS
    '============================================================================================================
    <Serializable(),
      System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"),
      System.Xml.Serialization.XmlInclude(GetType(tEnumType)),
      System.Xml.Serialization.XmlInclude(GetType(tDAType)),
      System.Xml.Serialization.XmlInclude(GetType(tDOType)),
      System.Xml.Serialization.XmlInclude(GetType(tLNodeType))>
    Public MustInherit Class tIDNaming
        Inherits tBaseElement

        ''' <summary>
        ''' A plain field with no Specified flag, so id is always written, appearing as id="" when
        ''' left empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("id", DataType:="normalizedString")>
        Public Identifier As String = String.Empty

        ''' <summary>
        ''' desc is written only after a non-empty assignment, and assigning Nothing or ""
        ''' afterwards clears the flag again.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("desc", DataType:="normalizedString")>
        Public Property Description() As String
            Set(value As String)
                DescriptionSpecified = Not String.IsNullOrEmpty(value)
                m_Description = Value
            End Set
            Get
                Return m_Description
            End Get
        End Property
        Private m_Description As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public DescriptionSpecified As Boolean = False

    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tEnumType
        Inherits tIDNaming

        ''' <summary>
        ''' Each entry becomes an EnumVal child directly under the enum type element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("EnumVal")>
        Public EnumValues() As tEnumVal
    End Class


    '6..?? Abstract data attribute
    '============================================================================================================
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL"),
     System.Xml.Serialization.XmlInclude(GetType(tBDA)),
     System.Xml.Serialization.XmlInclude(GetType(tDA))>
    Public MustInherit Class tAbstractDataAttribute
        Inherits tUnNaming

        ''' <summary>
        ''' Shared by tDA and tBDA. The XmlInclude entries on this class let a member typed as the
        ''' abstract class hold either one. Each tVal becomes a separate Val child.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Val")>
        Public Values() As tVal

        ''' <summary>
        ''' Has no DataType, unlike the name fields on the instance classes. It is always written,
        ''' even when empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("name")>
        Public Name As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("sAddr", DataType:="normalizedString")>
        Public Property sAddr() As String
            Set(value As String)
                sAddrSpecified = Not String.IsNullOrEmpty(value)
                m_sAddr = Value
            End Set
            Get
                Return m_sAddr
            End Get
        End Property
        Private m_sAddr As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public sAddrSpecified As Boolean = False

        ''' <summary>
        ''' A plain field, so bType is written even when empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("bType")>
        Public BasicType As String = String.Empty

        ''' <summary>
        ''' The getter returns Setting until assigned, but valKind is written only after an
        ''' assignment, so check ValueKindSpecified before trusting the value.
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
        ''' An empty or Nothing value leaves type off the element. Any non-empty value writes it.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("type", DataType:="normalizedString")>
        Public Property Type() As String
            Set(value As String)
                TypeSpecified = Not String.IsNullOrEmpty(value)
                m_Type = Value
            End Set
            Get
                Return m_Type
            End Get
        End Property
        Private m_Type As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public TypeSpecified As Boolean = False

        ''' <summary>
        ''' Assigning 0 still marks the attribute, so count="0" is written. Only an instance never
        ''' assigned omits count.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("count")>
        Public Property count() As UInteger
            Set(value As UInteger)
                countSpecified = True
                m_count = Value
            End Set
            Get
                Return m_count
            End Get
        End Property
        Private m_count As UInteger = 0

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public countSpecified As Boolean = False

    End Class
    '6.3.4 Enumeration value
    '============================================================================================================
    <Serializable(),
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tEnumVal

        ''' <summary>
        ''' Stored as a String mapped to the XML integer type, so no .NET numeric range applies to
        ''' it.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("ord", DataType:="integer")>
        Public Ordinal As String = String.Empty

        ''' <summary>
        ''' XmlText places the value in the element's text content, with the ordinal as its only
        ''' attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="normalizedString")>
        Public Value As String = String.Empty
    End Class

    <Serializable(),
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tVal

        ''' <summary>
        ''' The getter returns 1 until assigned, but sGroup is written only after an assignment. A
        ''' value left at 1 by default writes no sGroup, while explicitly assigning 1 writes
        ''' sGroup="1".
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("sGroup")>
        Public Property SettingGroup() As UInteger
            Set(value As UInteger)
                SettingGroupSpecified = True
                m_SettingGroup = Value
            End Set
            Get
                Return m_SettingGroup
            End Get
        End Property
        Private m_SettingGroup As UInteger = 1

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public SettingGroupSpecified As Boolean = False

        ''' <summary>
        ''' Written as the text content of the Val element.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="normalizedString")>
        Public Value As String = String.Empty

    End Class
    '6.4 Value of a control element
    '6.5.11 Client LN
    '============================================================================================================
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tClientLN

        ''' <summary>
        ''' None of the three fields has a Specified flag, so prefix, lnClass and lnInst are all
        ''' written, empty or not.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("prefix", DataType:="normalizedString")>
        Public LogicalNodePrefix As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("lnClass")>
        Public LogicalNodeClass As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", DataType:="normalizedString")>
        Public LogicalNodeInstance As String = String.Empty

    End Class
    '6.5.13 Service: report, sampled value and goose control block
    '============================================================================================================
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tTrgOps

        ''' <summary>
        ''' Each trigger flag is written only once it has been assigned. Assigning False writes the
        ''' attribute as false, while an untouched flag is left off, so the output distinguishes an
        ''' explicit off from a flag never stated.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("dchg")>
        Public Property DataChange() As System.Boolean
            Set(value As Boolean)
                DataChangeSpecified = True
                m_DataChange = Value
            End Set
            Get
                Return m_DataChange
            End Get
        End Property
        Private m_DataChange As Boolean = False

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public DataChangeSpecified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("qchg")>
        Public Property QualityChange() As Boolean
            Set(value As Boolean)
                QualityChangeSpecified = True
                m_QualityChange = Value
            End Set
            Get
                Return m_QualityChange
            End Get
        End Property
        Private m_QualityChange As Boolean = False

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public QualityChangeSpecified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("dupd")>
        Public Property DataUpdate() As Boolean
            Set(value As Boolean)
                DataUpdateSpecified = True
                m_DataUpdate = Value
            End Set
            Get
                Return m_DataUpdate
            End Get
        End Property
        Private m_DataUpdate As Boolean = False

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public DataUpdateSpecified As Boolean = False

        ''' <summary>
        ''' Same rule as the other triggers: any assignment, True or False, makes period appear in
        ''' the output.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("period")>
        Public Property Period() As System.Boolean
            Set(value As Boolean)
                PeriodSpecified = True
                m_Period = Value
            End Set
            Get
                Return m_Period
            End Get
        End Property
        Private m_Period As Boolean = False
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public PeriodSpecified As Boolean = False

    End Class
    '6.1.1 Common elements
    '============================================================================================================
    <Serializable(), System.Xml.Serialization.XmlInclude(GetType(tLog)),
    System.Xml.Serialization.XmlInclude(GetType(tAccessControl)),
    System.Xml.Serialization.XmlInclude(GetType(tHitem)),
    System.Xml.Serialization.XmlInclude(GetType(tPrivate)),
    System.Xml.Serialization.XmlInclude(GetType(tText)),
    System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public MustInherit Class tAnyContentFromOtherNamespace
        ''' <summary>
        ''' Collects child nodes that no member of the class maps, so foreign-namespace content read
        ''' from a file is kept and written back on serialization.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()>
        Public [Any]() As System.Xml.XmlNode

        ''' <summary>
        ''' Receives every attribute not mapped to a member of the concrete class, so unknown
        ''' attributes survive a read and write cycle.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>
        Public [AnyAttr]() As System.Xml.XmlAttribute

        ''' <summary>
        ''' Holds character data placed directly inside the element, alongside any child nodes kept
        ''' in Any.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute()>
        Public [Text] As String
    End Class

    ''' <summary>
    ''' Base for quantities written as a decimal number in text content, with the unit as
    ''' attributes. unit has no Specified flag and is always written. The XmlInclude entries let
    ''' members typed as this class hold the listed duration, bit rate and voltage subclasses.
    ''' </summary>
    <System.SerializableAttribute(),
     System.Xml.Serialization.XmlInclude(GetType(tDurationInMilliSec)),
     System.Xml.Serialization.XmlInclude(GetType(tDurationInSec)),
     System.Xml.Serialization.XmlInclude(GetType(tBitRateInMbPerSec)),
     System.Xml.Serialization.XmlInclude(GetType(tVoltage)),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tValueWithUnit
        '------------------------------------------------------ Attribute ------------------------------------------------------
        <System.Xml.Serialization.XmlAttributeAttribute("unit")>
        Public Unit As tSIUnitEnum

        ''' <summary>
        ''' The flag follows the value, not the assignment. Any multiplier other than None is
        ''' written, and assigning None clears the flag so the attribute disappears. For example,
        ''' setting another multiplier and then None leaves MultiplierSpecified False.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("multiplier")>
        Public Property Multiplier() As tUnitMultiplierEnum
            Set(value As tUnitMultiplierEnum)
                MultiplierSpecified = Value <> tUnitMultiplierEnum.None
                m_Multiplier = Value
            End Set
            Get
                Return m_Multiplier
            End Get
        End Property
        Private m_Multiplier As tUnitMultiplierEnum = tUnitMultiplierEnum.None
        ''' <summary>
        ''' XmlSerializer checks this flag before writing multiplier, and XmlIgnore keeps the flag
        ''' out of the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public MultiplierSpecified As Boolean = False
        '------------------------------------------------------ Data ------------------------------------------------------
        <System.Xml.Serialization.XmlTextAttribute()>
        Public Value As Decimal
    End Class

    '6.1.1.3 Text
    '============================================================================================================
    <System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tText
        Inherits tAnyContentFromOtherNamespace

        ''' <summary>
        ''' A plain field, so source is written as source="" when empty, unlike tPrivate.Source,
        ''' which is omitted when empty.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("source", DataType:="anyURI")>
        Public Source As String = String.Empty
    End Class

    ''' <summary>
    ''' Has no members of its own. All of its content arrives through the inherited Any, AnyAttr and
    ''' Text members.
    ''' </summary>
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tLog
        Inherits tAnyContentFromOtherNamespace
    End Class

    ''' <summary>
    ''' Like tLog, it carries only the inherited free-form content.
    ''' </summary>
    <Serializable(),
       System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tAccessControl
        Inherits tAnyContentFromOtherNamespace
    End Class

    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tPrivate
        Inherits tAnyContentFromOtherNamespace

        ''' <summary>
        ''' type is written only for a non-empty value. Resetting it to "" or Nothing removes the
        ''' attribute again.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("type", DataType:="normalizedString")>
        Public Property Type() As String
            Set(value As String)
                TypeSpecified = Not String.IsNullOrEmpty(value)
                m_Type = Value
            End Set
            Get
                Return m_Type
            End Get
        End Property
        Private m_Type As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public TypeSpecified As Boolean = False

        ''' <summary>
        ''' Same flag rule as Type: an empty or Nothing source is left off the element.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("source", DataType:="anyURI")>
        Public Property Source() As String
            Set(value As String)
                SourceSpecified = Not String.IsNullOrEmpty(value)
                m_Source = Value
            End Set
            Get
                Return m_Source
            End Get
        End Property
        Private m_Source As String = String.Empty

        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public SourceSpecified As Boolean = False

    End Class

    ''' <summary>
    ''' The XmlInclude list makes each derived class known to XmlSerializer when a member is typed
    ''' as tBaseElement or an intermediate abstract class. A new element class used through such a
    ''' member, without an element mapping that names it, must be added here or serializing it
    ''' fails.
    ''' </summary>
    <Serializable(),
     System.Xml.Serialization.XmlInclude(GetType(tIDNaming)),
     System.Xml.Serialization.XmlInclude(GetType(tEnumType)),
     System.Xml.Serialization.XmlInclude(GetType(tDAType)),
     System.Xml.Serialization.XmlInclude(GetType(tDOType)),
     System.Xml.Serialization.XmlInclude(GetType(tLNodeType)),
     System.Xml.Serialization.XmlInclude(GetType(tNaming)),
     System.Xml.Serialization.XmlInclude(GetType(tSDO)),
     System.Xml.Serialization.XmlInclude(GetType(tSubNetwork)),
     System.Xml.Serialization.XmlInclude(GetType(tControl)),
     System.Xml.Serialization.XmlInclude(GetType(tControlWithIEDName)),
     System.Xml.Serialization.XmlInclude(GetType(tSampledValueControl)),
     System.Xml.Serialization.XmlInclude(GetType(tGSEControl)),
     System.Xml.Serialization.XmlInclude(GetType(tControlWithTriggerOpt)),
     System.Xml.Serialization.XmlInclude(GetType(tLogControl)),
     System.Xml.Serialization.XmlInclude(GetType(tReportControl)),
     System.Xml.Serialization.XmlInclude(GetType(tDataSet)),
     System.Xml.Serialization.XmlInclude(GetType(tAccessPoint)),
     System.Xml.Serialization.XmlInclude(GetType(tIED)),
     System.Xml.Serialization.XmlInclude(GetType(tLNodeContainer)),
     System.Xml.Serialization.XmlInclude(GetType(tConnectivityNode)),
     System.Xml.Serialization.XmlInclude(GetType(tPowerSystemResource)),
     System.Xml.Serialization.XmlInclude(GetType(tSubFunction)),
     System.Xml.Serialization.XmlInclude(GetType(tFunction)),
     System.Xml.Serialization.XmlInclude(GetType(tTapChanger)),
     System.Xml.Serialization.XmlInclude(GetType(tSubEquipment)),
     System.Xml.Serialization.XmlInclude(GetType(tEquipment)),
     System.Xml.Serialization.XmlInclude(GetType(tGeneralEquipment)),
     System.Xml.Serialization.XmlInclude(GetType(tPowerTransformer)),
     System.Xml.Serialization.XmlInclude(GetType(tAbstractConductingEquipment)),
     System.Xml.Serialization.XmlInclude(GetType(tTransformerWinding)),
     System.Xml.Serialization.XmlInclude(GetType(tConductingEquipment)),
     System.Xml.Serialization.XmlInclude(GetType(tEquipmentContainer)),
     System.Xml.Serialization.XmlInclude(GetType(tBay)),
     System.Xml.Serialization.XmlInclude(GetType(tVoltageLevel)),
     System.Xml.Serialization.XmlInclude(GetType(tSubstation)),
     System.Xml.Serialization.XmlInclude(GetType(tUnNaming)),
     System.Xml.Serialization.XmlInclude(GetType(tDO)),
     System.Xml.Serialization.XmlInclude(GetType(tAbstractDataAttribute)),
     System.Xml.Serialization.XmlInclude(GetType(tBDA)),
     System.Xml.Serialization.XmlInclude(GetType(tDA)),
     System.Xml.Serialization.XmlInclude(GetType(tCommunication)),
     System.Xml.Serialization.XmlInclude(GetType(tSCLControl)),
     System.Xml.Serialization.XmlInclude(GetType(tSettingControl)),
     System.Xml.Serialization.XmlInclude(GetType(tInputs)),
     System.Xml.Serialization.XmlInclude(GetType(tDAI)),
     System.Xml.Serialization.XmlInclude(GetType(tSDI)),
     System.Xml.Serialization.XmlInclude(GetType(tDOI)),
     System.Xml.Serialization.XmlInclude(GetType(tControlBlock)),
     System.Xml.Serialization.XmlInclude(GetType(tSMV)),
     System.Xml.Serialization.XmlInclude(GetType(tGSE)),
     System.Xml.Serialization.XmlInclude(GetType(tConnectedAP)),
     System.Xml.Serialization.XmlInclude(GetType(tRptEnabled)),
     System.Xml.Serialization.XmlInclude(GetType(tAnyLN)),
     System.Xml.Serialization.XmlInclude(GetType(tLN0)),
     System.Xml.Serialization.XmlInclude(GetType(tLN)),
     System.Xml.Serialization.XmlInclude(GetType(tLDevice)),
     System.Xml.Serialization.XmlInclude(GetType(tServer)),
     System.Xml.Serialization.XmlInclude(GetType(tTerminal)),
     System.Xml.Serialization.XmlInclude(GetType(tLNode)),
     System.Xml.Serialization.XmlType([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public MustInherit Class tBaseElement

        ''' <summary>
        ''' Catches child elements that have no mapped member in the concrete class, keeping unknown
        ''' content across a read and write.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyElementAttribute()>
        Public [Any]() As System.Xml.XmlElement

        ''' <summary>
        ''' A single optional Text child, omitted when Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Text")>
        Public [Text] As tText

        ''' <summary>
        ''' Each tPrivate becomes a repeated Private child with no wrapper element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Private")>
        Public [Private]() As tPrivate

        ''' <summary>
        ''' Receives every attribute not mapped by the concrete class.
        ''' </summary>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>
        Public [AnyAttr]() As System.Xml.XmlAttribute
    End Class

    ''' <summary>
    ''' Does not inherit tBaseElement, so it has no catch-all members, and unmapped content under a
    ''' header is not kept.
    ''' </summary>
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tHeader

        <System.Xml.Serialization.XmlElementAttribute("Text")>
        Public [Text] As tText

        ''' <summary>
        ''' With no XmlArray attribute, the wrapper element takes the member name History and holds
        ''' one Hitem child per entry. A Nothing array writes no wrapper.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItemAttribute("Hitem", IsNullable:=False)>
        Public [History]() As tHitem

        <System.Xml.Serialization.XmlAttributeAttribute("id", DataType:="normalizedString")>
        Public Identifier As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("version", DataType:="normalizedString")>
        Public Version As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("revision", DataType:="normalizedString")>
        Public Revision As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("toolID", DataType:="normalizedString")>
        Public ToolIdentifier As String = String.Empty

        ''' <summary>
        ''' Has no Specified flag, so nameStructure is always written, using the enum's default
        ''' value when unset.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("nameStructure")>
        Public NameStructure As tHeaderNameStructure

    End Class

    ''' <summary>
    ''' Inherits free-form content, so a history entry can hold text and foreign elements. All of
    ''' its attributes are plain fields, written even when empty.
    ''' </summary>
    <Serializable(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")>
    Public Class tHitem
        Inherits tAnyContentFromOtherNamespace

        <System.Xml.Serialization.XmlAttributeAttribute("version", DataType:="normalizedString")>
        Public Version As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("revision", DataType:="normalizedString")>
        Public Revision As String = String.Empty

        ''' <summary>
        ''' Kept as plain normalized text, so no date parsing or format check happens on this side.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("when", DataType:="normalizedString")>
        Public [When] As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("who", DataType:="normalizedString")>
        Public Who As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("what", DataType:="normalizedString")>
        Public What As String = String.Empty

        <System.Xml.Serialization.XmlAttributeAttribute("why", DataType:="normalizedString")>
        Public Why As String = String.Empty
    End Class
End Namespace
