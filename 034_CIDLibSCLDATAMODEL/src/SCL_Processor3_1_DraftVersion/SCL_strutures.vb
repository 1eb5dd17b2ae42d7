' Defines a display-text attribute and XML-serializable classes for part of the SCL model, each
' mapping backing fields to XML attributes, elements or text through XmlSerializer attributes.
' Many attributes follow one pattern: a value field, a companion specified flag that only the
' property setter raises, and a read-only XxxSpecified property marked XmlIgnore. When writing,
' XmlSerializer consults the matching Specified member and omits the attribute while it is False,
' so constructor defaults stay out of the output. Because the setter raises the flag, a value read
' from XML and a value assigned in code both count as specified.
Namespace SCL_Processor3_1_DraftVersion

    ''' <summary>
    ''' Attribute carrying a display string for whatever it decorates; AllowMultiple False allows
    ''' one per target, and the text can be replaced after construction through Text.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=False)> Public Class UIEnumElementDisplayText : Inherits Attribute
        Protected theText As String
        Sub New(ByVal Text As String)
            theText = Text
        End Sub

        Public Property Text() As String
            Get
                Return theText
            End Get
            Set(ByVal value As String)
                theText = value
            End Set
        End Property
    End Class

#Region " Base Classes "

    ''' <summary>
    ''' Abstract base that adds the optional desc attribute to tBaseElement; its constructor is
    ''' Protected, so instances exist only through derived classes.
    ''' </summary>
    Public MustInherit Class tUnNaming : Inherits tBaseElement

        Private p_attribute_desc As String

        Private p_attribute_desc_specified As Boolean

        Protected Sub New()
            MyBase.New()
            ' Desc returns an empty string rather than Nothing until assigned, while the cleared
            ' flag keeps that empty value from being written.
            Me.p_attribute_desc = ""
            Me.p_attribute_desc_specified = False
        End Sub

        <System.Xml.Serialization.XmlAttribute("desc")> Public Property Desc() As String
            Get
                Return p_attribute_desc
            End Get
            Set(ByVal value As String)
                ' Assigning even an empty string marks desc as specified, so it will then be
                ' written as an empty attribute.
                p_attribute_desc = value
                p_attribute_desc_specified = True
            End Set
        End Property
        ''' <summary>
        ''' XmlIgnore keeps DescSpecified itself out of the XML; it exists only to report, and to
        ''' let the serializer see, whether desc was set.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return p_attribute_desc_specified
            End Get
        End Property
    End Class
#End Region

#Region " Duplicate Element Replacements "

#Region " Transformer Winding Classes "

    ''' <summary>
    ''' Transformer winding: a conducting-equipment element with a type attribute plus an optional
    ''' TapChanger child and an optional NeutralPoint terminal.
    ''' </summary>
    Public Class tTransformerWinding : Inherits tAbstractConductingEquipment
        Private p_attribute_type As tTransformerWindingEnum

        Private p_element_tapchanger As tTapChanger

        Private p_element_neutralpoint As tTerminal

        ''' <summary>
        ''' Unlike most other attributes here, type names an explicit namespace, so the serializer
        ''' writes and matches it as a namespace-qualified attribute; it has no Specified flag, so
        ''' it is always written, holding the enum's default member when never set.
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property [Type]() As tTransformerWindingEnum
            Get
                Return p_attribute_type
            End Get
            Set(ByVal value As tTransformerWindingEnum)
                p_attribute_type = value
            End Set
        End Property
        ''' <summary>
        ''' A Nothing TapChanger is left out of the output; when reading, the property stays Nothing
        ''' if the element is absent.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("TapChanger", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property TapChanger() As tTapChanger
            Get
                Return p_element_tapchanger
            End Get
            Set(ByVal value As tTapChanger)
                p_element_tapchanger = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElement("NeutralPoint", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property NeutralPoint() As tTerminal
            Get
                Return p_element_neutralpoint
            End Get
            Set(ByVal value As tTerminal)
                p_element_neutralpoint = value
            End Set
        End Property
    End Class
#End Region

#End Region

    ''' <summary>
    ''' Time synchronisation protocol flags layered on tServiceYesNo: sntp, c37_238 and other, each
    ''' an optional Boolean attribute with its own specified flag.
    ''' </summary>
    Public Class tTimeSyncProt : Inherits tServiceYesNo
        Private p_attribute_sntp As Boolean

        Private p_attribute_sntp_specified As Boolean

        Private p_attribute_c37_238 As Boolean

        Private p_attribute_c37_238_specified As Boolean

        Private p_attribute_other As Boolean

        Private p_attribute_other_specified As Boolean

        Public Sub New()
            MyBase.New()
            ' sntp defaults to True but stays unspecified, so an untouched object reports Sntp as
            ' True yet writes no sntp attribute; a file that omits it therefore reads back as True
            ' too.
            Me.p_attribute_sntp = true
            Me.p_attribute_sntp_specified = false
            Me.p_attribute_c37_238 = false
            Me.p_attribute_c37_238_specified = false
            Me.p_attribute_other = false
            Me.p_attribute_other_specified = false
        End Sub
        
        <System.Xml.Serialization.XmlAttribute("sntp")> _
        Public Property Sntp() As Boolean
            Get
                Return Me.p_attribute_sntp
            End Get
            Set
                Me.p_attribute_sntp = value
                ' Raising the flag here, not in the constructor, is what makes a parsed or
                ' assigned value appear in later output, even when it equals the default.
                Me.p_attribute_sntp_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property SntpSpecified() As Boolean
            Get
                Return Me.p_attribute_sntp_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttribute("c37_238")> _
        Public Property C37_238() As Boolean
            Get
                Return Me.p_attribute_c37_238
            End Get
            Set
                Me.p_attribute_c37_238 = value
                Me.p_attribute_c37_238_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property C37_238Specified() As Boolean
            Get
                Return Me.p_attribute_c37_238_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttribute("other")> _
        Public Property Other() As Boolean
            Get
                Return Me.p_attribute_other
            End Get
            Set
                Me.p_attribute_other = value
                Me.p_attribute_other_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property OtherSpecified() As Boolean
            Get
                Return Me.p_attribute_other_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Trigger option flags dchg, qchg, dupd, period and gi, each an optional Boolean attribute
    ''' with the same value-plus-specified pairing.
    ''' </summary>
    Public Class tTrgOps
        Private p_attribute_dchg As Boolean

        Private p_attribute_dchg_specified As Boolean

        Private p_attribute_qchg As Boolean

        Private p_attribute_qchg_specified As Boolean

        Private p_attribute_dupd As Boolean

        Private p_attribute_dupd_specified As Boolean

        Private p_attribute_period As Boolean

        Private p_attribute_period_specified As Boolean

        Private p_attribute_gi As Boolean

        Private p_attribute_gi_specified As Boolean
        
        Public Sub New()
            MyBase.New()
            Me.p_attribute_dchg = false
            Me.p_attribute_dchg_specified = false
            Me.p_attribute_qchg = false
            Me.p_attribute_qchg_specified = false
            Me.p_attribute_dupd = false
            Me.p_attribute_dupd_specified = false
            Me.p_attribute_period = false
            Me.p_attribute_period_specified = false
            ' gi alone defaults to True; like the others it stays unspecified, so an object built
            ' in code reports Gi as True but writes no gi attribute until Gi is assigned.
            Me.p_attribute_gi = true
            Me.p_attribute_gi_specified = false
        End Sub
        
        <System.Xml.Serialization.XmlAttribute("dchg")> _
        Public Property Dchg() As Boolean
            Get
                Return Me.p_attribute_dchg
            End Get
            Set
                Me.p_attribute_dchg = value
                Me.p_attribute_dchg_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property DchgSpecified() As Boolean
            Get
                Return Me.p_attribute_dchg_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttribute("qchg")> _
        Public Property Qchg() As Boolean
            Get
                Return Me.p_attribute_qchg
            End Get
            Set
                Me.p_attribute_qchg = value
                Me.p_attribute_qchg_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property QchgSpecified() As Boolean
            Get
                Return Me.p_attribute_qchg_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttribute("dupd")> _
        Public Property Dupd() As Boolean
            Get
                Return Me.p_attribute_dupd
            End Get
            Set
                Me.p_attribute_dupd = value
                Me.p_attribute_dupd_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property DupdSpecified() As Boolean
            Get
                Return Me.p_attribute_dupd_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttribute("period")> _
        Public Property Period() As Boolean
            Get
                Return Me.p_attribute_period
            End Get
            Set
                Me.p_attribute_period = value
                Me.p_attribute_period_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property PeriodSpecified() As Boolean
            Get
                Return Me.p_attribute_period_specified
            End Get
        End Property
        
        <System.Xml.Serialization.XmlAttribute("gi")> _
        Public Property Gi() As Boolean
            Get
                Return Me.p_attribute_gi
            End Get
            Set
                Me.p_attribute_gi = value
                Me.p_attribute_gi_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property GiSpecified() As Boolean
            Get
                Return Me.p_attribute_gi_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A value entry: text content with an optional sGroup attribute.
    ''' </summary>
    Public Class tVal
        Private p_attribute_sGroup As UInt32
        
        Private p_attribute_sGroup_specified As Boolean
        
        Private p_element_value As String

        ''' <summary>
        ''' Only the flag is initialised: SGroup reads 0 and Value reads Nothing until assigned, and
        ''' sGroup is omitted on write until SGroup is set, even to 0.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.p_attribute_sGroup_specified = false
        End Sub
        
        <System.Xml.Serialization.XmlAttribute("sGroup")> _
        Public Property SGroup() As UInt32
            Get
                Return Me.p_attribute_sGroup
            End Get
            Set
                Me.p_attribute_sGroup = value
                Me.p_attribute_sGroup_specified = true
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property SGroupSpecified() As Boolean
            Get
                Return Me.p_attribute_sGroup_specified
            End Get
        End Property
        
        ''' <summary>
        ''' Value maps to the element's own text content rather than to a child element or
        ''' attribute.
        ''' </summary>
        <System.Xml.Serialization.XmlText(DataType:="normalizedString")> _
        Public Property Value() As String
            Get
                Return Me.p_element_value
            End Get
            Set
                Me.p_element_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the optional setToRO Boolean attribute, defaulting to False and written only once
    ''' SetToRO has been assigned.
    ''' </summary>
    Public Class tValueHandling
        Private p_attribute_setToRO As Boolean

        Private p_attribute_setToRO_specified As Boolean

        Public Sub New()
            MyBase.New()
            Me.p_attribute_setToRO = false
            Me.p_attribute_setToRO_specified = false
        End Sub

        <System.Xml.Serialization.XmlAttribute("setToRO")> _
        Public Property SetToRO() As Boolean
            Get
                Return Me.p_attribute_setToRO
            End Get
            Set
                Me.p_attribute_setToRO = value
                Me.p_attribute_setToRO_specified = true
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property SetToROSpecified() As Boolean
            Get
                Return Me.p_attribute_setToRO_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Decimal value with a unit, written as element text plus unit and multiplier attributes; the
    ''' fields are Protected so subclasses such as tVoltage can reach them directly.
    ''' </summary>
    Public Class tValueWithUnit
        ''' <summary>
        ''' unit has no specified flag, so it is always written, holding the enum's default member
        ''' if never set.
        ''' </summary>
        Protected p_attribute_unit As tSIUnitEnum

        Protected p_attribute_multiplier As tUnitMultiplierEnum

        Protected p_attribute_multiplier_specified As Boolean

        Protected p_element_value As Decimal

        Public Sub New()
            MyBase.New()
            ' multiplier starts at None and is omitted on write until Multiplier is assigned;
            ' assigning None explicitly still marks it specified and writes it.
            Me.p_attribute_multiplier = tUnitMultiplierEnum.None
            Me.p_attribute_multiplier_specified = false
        End Sub

        ''' <remarks/>
        <System.Xml.Serialization.XmlAttribute("unit", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Unit() As tSIUnitEnum
            Get
                Return Me.p_attribute_unit
            End Get
            Set
                Me.p_attribute_unit = value
            End Set
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlAttribute("multiplier", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Multiplier() As tUnitMultiplierEnum
            Get
                Return Me.p_attribute_multiplier
            End Get
            Set
                Me.p_attribute_multiplier = value
                Me.p_attribute_multiplier_specified = true
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()> _
        Public ReadOnly Property MultiplierSpecified() As Boolean
            Get
                Return Me.p_attribute_multiplier_specified
            End Get
        End Property

        ''' <remarks/>
        <System.Xml.Serialization.XmlTextAttribute()>
        Public Property Value() As Decimal
            Get
                ' The Decimal value becomes the element's text content; with no specified flag it
                ' is written even when it is zero.
                Return Me.p_element_value
            End Get
            Set
                Me.p_element_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Adds no members; it gives the Voltage element its own type while reusing the value, unit and
    ''' multiplier mapping.
    ''' </summary>
    Public Class tVoltage : Inherits tValueWithUnit
    End Class

    ''' <summary>
    ''' Voltage level container: one optional Voltage child plus repeated Bay and Function children,
    ''' on top of what tEquipmentContainer maps.
    ''' </summary>
    Public Class tVoltageLevel : Inherits tEquipmentContainer

        Private p_element_voltage As tVoltage

        Private p_element_bay As tBay()

        Private p_element_function As tFunction()

        <System.Xml.Serialization.XmlElement("Voltage", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Voltage() As tVoltage
            Get
                Return p_element_voltage
            End Get
            Set(ByVal value As tVoltage)
                p_element_voltage = value
            End Set
        End Property

        ''' <summary>
        ''' XmlElement on an array writes each item as a sibling Bay element with no wrapper;
        ''' Nothing or an empty array writes none, and reading collects every Bay element into the
        ''' array.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Bay", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property Bay() As tBay()
            Get
                Return p_element_bay
            End Get
            Set(ByVal value As tBay())
                p_element_bay = value
            End Set
        End Property

        ''' <summary>
        ''' Function children follow the same unwrapped-array rule as Bay; the square brackets let
        ''' the reserved word Function serve as the property name.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Function", Namespace:="http://www.iec.ch/61850/2003/SCL")>
        Public Property [Function]() As tFunction()
            Get
                Return p_element_function
            End Get
            Set(ByVal value As tFunction())
                p_element_function = value
            End Set
        End Property
    End Class

End Namespace
