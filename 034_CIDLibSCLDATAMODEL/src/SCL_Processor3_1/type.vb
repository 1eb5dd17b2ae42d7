' Plain data classes that XmlSerializer maps to and from an SCL configuration document, each
' property bound by its serialization attribute to one XML attribute, text node or child element.
' Reading builds each object with its field initializers and then fills the fields through the
' property setters; writing reads them back through the getters. Optional scalar attributes pair a
' value field with a Boolean flag that only the setter raises, exposed as a read-only, XML-ignored
' property following the serializer's XxxSpecified naming. As a result, an attribute missing from
' the input keeps its field default while its flag stays False. Child collections are arrays that
' stay Nothing until assigned, and types such as tSubFunction, tVoltageLevel and tTapChanger nest
' arrays of one another to form the substation tree.
Option Strict On
Option Explicit On

Imports System
Imports System.Xml.Serialization
Imports CIDLib.SCL_DATA_MODEL.SCL_General

Namespace SCL_Processor3_1

''' <summary>
''' Holds the setting-group attributes of a control element. numOfSGs is kept as raw text, so no
''' number or range is checked here. actSG defaults to the string "1", so it reads as "1" when the
''' attribute is absent, and because it is never Nothing it is written on output even if nobody set
''' it.
''' </summary>
Public Class tSettingControl
    Inherits tUnNaming
    
    ''' <summary>
    ''' Nothing until assigned. XmlSerializer leaves a Nothing string attribute out of the output,
    ''' so an unset count is simply omitted rather than written empty.
    ''' </summary>
    Private p_attribute_numOfSGs As String
    
    Private p_attribute_actSG As String = "1"
    
    ''' <summary>
    ''' UShort limits resvTms to 0 through 65535. A larger or negative number in the XML makes
    ''' reading fail instead of wrapping around.
    ''' </summary>
    Private p_attribute_resvTms As UShort
    
    ''' <summary>
    ''' Needed because 0 is both the field default and a legal value, so the number alone cannot
    ''' show whether resvTms was present.
    ''' </summary>
    Private p_attribute_resvTms_specified As Boolean = false
    
    <System.Xml.Serialization.XmlAttributeAttribute("numOfSGs")>  _
    Public Property NumOfSGs() As String
        Get
            Return Me.p_attribute_numOfSGs
        End Get
        Set
            Me.p_attribute_numOfSGs = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("actSG")>  _
    Public Property ActSG() As String
        Get
            Return Me.p_attribute_actSG
        End Get
        Set
            Me.p_attribute_actSG = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("resvTms")>  _
    Public Property ResvTms() As UShort
        Get
            Return Me.p_attribute_resvTms
        End Get
        Set
            Me.p_attribute_resvTms = value
            ' Raising the flag inside the setter means any assignment marks the value as given,
            ' including a 0 assigned by the deserializer when the attribute holds 0. Nothing in
            ' this class lowers the flag again.
            Me.p_attribute_resvTms_specified = true
        End Set
    End Property
    
    ''' <summary>
    ''' Read-only and excluded from XML itself. Its name pairs it with ResvTms, so the serializer
    ''' can consult it and skip an unassigned resvTms on output.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property ResvTmsSpecified() As Boolean
        Get
            Return Me.p_attribute_resvTms_specified
        End Get
    End Property
End Class

''' <summary>
''' Wraps two optional child elements, SGEdit and ConfSG, with at most one of each. A Nothing
''' reference writes no element, and an absent element leaves the property Nothing after reading, so
''' callers must test for Nothing before descending.
''' </summary>
Public Class tSettingGroups
    
    Private p_element_sgedit As SGEdit
    
    Private p_element_confsg As ConfSG
    
    ''' <summary>
    ''' The XML element name and namespace are fixed by this attribute, so renaming the property
    ''' would not change the document format, but changing the string here would.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SGEdit", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SGEdit() As SGEdit
        Get
            Return Me.p_element_sgedit
        End Get
        Set
            Me.p_element_sgedit = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConfSG", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConfSG() As ConfSG
        Get
            Return Me.p_element_confsg
        End Get
        Set
            Me.p_element_confsg = value
        End Set
    End Property
End Class

''' <summary>
''' Declares no members of its own. Everything an SMV element reads or writes comes from
''' tControlBlock.
''' </summary>
Public Class tSMV
    Inherits tControlBlock
End Class

''' <summary>
''' Adds two optional delivery attributes to the service-with-maximum base, each with its own
''' Specified flag.
''' </summary>
Public Class tSMVsc
    Inherits tServiceWithMax
    
    ''' <summary>
    ''' Defaults to multicast, so a reader gets multicast when the attribute was absent. Check
    ''' DeliverySpecified to tell an explicit multicast from a missing one.
    ''' </summary>
    Private p_attribute_delivery As tSMVDeliveryEnum = tSMVDeliveryEnum.multicast
    
    Private p_attribute_delivery_specified As Boolean = false
    
    ''' <summary>
    ''' False is both the default and a legal value here, so only DeliveryConfSpecified shows
    ''' whether deliveryConf appeared in the input.
    ''' </summary>
    Private p_attribute_deliveryConf As Boolean = false
    
    Private p_attribute_deliveryConf_specified As Boolean = false
    
    ''' <summary>
    ''' This attribute names the SCL namespace while deliveryConf does not. The serializer therefore
    ''' matches delivery only as a namespace-qualified attribute and deliveryConf only as an
    ''' unqualified one.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("delivery", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Delivery() As tSMVDeliveryEnum
        Get
            Return Me.p_attribute_delivery
        End Get
        Set
            Me.p_attribute_delivery = value
            ' Any assignment raises the flag, even one of the default multicast. For example,
            ' copying one instance into another by assigning every property marks all of its
            ' attributes as specified, whether or not the source had them.
            Me.p_attribute_delivery_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DeliverySpecified() As Boolean
        Get
            Return Me.p_attribute_delivery_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("deliveryConf")>  _
    Public Property DeliveryConf() As Boolean
        Get
            Return Me.p_attribute_deliveryConf
        End Get
        Set
            Me.p_attribute_deliveryConf = value
            Me.p_attribute_deliveryConf_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DeliveryConfSpecified() As Boolean
        Get
            Return Me.p_attribute_deliveryConf_specified
        End Get
    End Property
End Class

'''    <description>Allows to define the meaning of the Fix, Conf and RO attributes of the corresponding FCDAs in Report, GSE, SMV control block. Fix means that the supporting attribute (e.g., smpRate) exists in the IED configuration (as the value of the corresponding FCDA) and cannot be changed by tools. Valid for all data in all control blocks of the same kind in all LN instances. Conf means that the supporting attribute is configurable and inherits the default value from the corresponding FCDA. Overridden by DAI defined for this attribute. Valid for all data in all control blocks of the same kind. RO means that in the IED configuration, the use of the supporting attribute is not configurable by tools and the IED shall use the value of the corresponding FCDA.</description>
Public Class tSMVSettings
    Inherits tServiceSettings
    
    ''' <summary>
    ''' svID, optFields and smpRate each default to Fix and read as Fix when absent. Their paired
    ''' flags are the only way to see that an attribute was missing rather than set to Fix.
    ''' </summary>
    Private p_attribute_svID As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    
    Private p_attribute_svID_specified As Boolean = false
    
    Private p_attribute_optFields As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    
    Private p_attribute_optFields_specified As Boolean = false
    
    Private p_attribute_smpRate As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    
    Private p_attribute_smpRate_specified As Boolean = false
    
    ''' <summary>
    ''' samplesPerSec and pdcTimeStamp default to False, which is also a legal value, so their
    ''' Specified flags carry the presence information.
    ''' </summary>
    Private p_attribute_samplesPerSec As Boolean = false
    
    Private p_attribute_samplesPerSec_specified As Boolean = false
    
    Private p_attribute_pdcTimeStamp As Boolean = false
    
    Private p_attribute_pdcTimeStamp_specified As Boolean = false
    
    ''' <summary>
    ''' Holds the repeated SmpRate child elements. Nothing means none were read, and on output a
    ''' Nothing array writes no elements at all.
    ''' </summary>
    Private p_element_smprate() As SmpRate
    
    Private p_element_samplespersec() As SamplesPerSec
    
    Private p_element_secpersamples() As SecPerSamples
    
    <System.Xml.Serialization.XmlAttributeAttribute("svID", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SvID() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_svID
        End Get
        Set
            Me.p_attribute_svID = value
            Me.p_attribute_svID_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SvIDSpecified() As Boolean
        Get
            Return Me.p_attribute_svID_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("optFields", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property OptFields() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_optFields
        End Get
        Set
            Me.p_attribute_optFields = value
            Me.p_attribute_optFields_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property OptFieldsSpecified() As Boolean
        Get
            Return Me.p_attribute_optFields_specified
        End Get
    End Property
    
    ''' <summary>
    ''' This SmpRate is the enum attribute. The SmpRate child elements go through SampleRate
    ''' instead, so code after sample-rate values must choose the right one of these two members.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("smpRate", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SmpRate() As tServiceSettingsEnum
        Get
            Return Me.p_attribute_smpRate
        End Get
        Set
            Me.p_attribute_smpRate = value
            Me.p_attribute_smpRate_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SmpRateSpecified() As Boolean
        Get
            Return Me.p_attribute_smpRate_specified
        End Get
    End Property
    
    ''' <summary>
    ''' A Boolean attribute. The SamplesPerSec child elements are exposed separately under the
    ''' property name SamplesPerSecond, while the XML name stays SamplesPerSec.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("samplesPerSec")>  _
    Public Property SamplesPerSec() As Boolean
        Get
            Return Me.p_attribute_samplesPerSec
        End Get
        Set
            Me.p_attribute_samplesPerSec = value
            Me.p_attribute_samplesPerSec_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SamplesPerSecSpecified() As Boolean
        Get
            Return Me.p_attribute_samplesPerSec_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("pdcTimeStamp")>  _
    Public Property PdcTimeStamp() As Boolean
        Get
            Return Me.p_attribute_pdcTimeStamp
        End Get
        Set
            Me.p_attribute_pdcTimeStamp = value
            Me.p_attribute_pdcTimeStamp_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property PdcTimeStampSpecified() As Boolean
        Get
            Return Me.p_attribute_pdcTimeStamp_specified
        End Get
    End Property
    
    ''' <summary>
    ''' XmlElementAttribute on an array writes each item as its own SmpRate element directly inside
    ''' this one, with no wrapper element. On reading, the serializer collects every such sibling
    ''' into a new array.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SmpRate", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SampleRate() As SmpRate()
        Get
            Return Me.p_element_smprate
        End Get
        Set
            Me.p_element_smprate = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SamplesPerSec", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SamplesPerSecond() As SamplesPerSec()
        Get
            Return Me.p_element_samplespersec
        End Get
        Set
            Me.p_element_samplespersec = value
        End Set
    End Property
    
    ''' <summary>
    ''' Unlike the other two element lists, this property keeps the element's own name, since no
    ''' attribute member in this class uses it.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("SecPerSamples", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SecPerSamples() As SecPerSamples()
        Get
            Return Me.p_element_secpersamples
        End Get
        Set
            Me.p_element_secpersamples = value
        End Set
    End Property
End Class

'''    <description>Sub-equipment is used to define assemblies of equipment being too small to become a piece of equipment. Characteristic property is that a sub-equipment is distinguished by function and not by construction. It is completely specified by the assigned functions. Its meaning is different than that of GeneralEquipment, which represents a piece of equipment normally distinguished by construction.</description>
Public Class tSubEquipment
    Inherits tPowerSystemResource
    
    ''' <summary>
    ''' Reads as none when phase is absent. PhaseSpecified tells an explicit value from that
    ''' default.
    ''' </summary>
    Private p_attribute_phase As tPhaseEnum = tPhaseEnum.none
    
    Private p_attribute_phase_specified As Boolean = false
    
    ''' <summary>
    ''' virtual defaults to False, and VirtualSpecified is raised by any assignment, including an
    ''' explicit False.
    ''' </summary>
    Private p_attribute_virtual As Boolean = false
    
    Private p_attribute_virtual_specified As Boolean = false
    
    ''' <summary>
    ''' Nothing until assigned or read. When present, each item becomes one EqFunction child element
    ''' with no wrapper element.
    ''' </summary>
    Private p_element_eqfunction() As tEqFunction
    
    ''' <summary>
    ''' phase is written namespace-qualified, while virtual below is unqualified, because only this
    ''' attribute names the SCL namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("phase", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Phase() As tPhaseEnum
        Get
            Return Me.p_attribute_phase
        End Get
        Set
            Me.p_attribute_phase = value
            Me.p_attribute_phase_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property PhaseSpecified() As Boolean
        Get
            Return Me.p_attribute_phase_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("virtual")>  _
    Public Property Virtual() As Boolean
        Get
            Return Me.p_attribute_virtual
        End Get
        Set
            Me.p_attribute_virtual = value
            Me.p_attribute_virtual_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property VirtualSpecified() As Boolean
        Get
            Return Me.p_attribute_virtual_specified
        End Get
    End Property
    
    '''    <description>One or more associated equipment functions.</description>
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

'''    <description>Function that can be part of a function or another subfunction. This allows to build a functional tree structure. Only the leaves of the tree may be linked to LNodes.</description>
Public Class tSubFunction
    Inherits tPowerSystemResource
    
    ''' <summary>
    ''' Free-text type. It stays Nothing and is omitted on output unless set, and no value list is
    ''' enforced here.
    ''' </summary>
    Private p_attribute_type As String
    
    Private p_element_generalequipment() As tGeneralEquipment
    
    Private p_element_conductingequipment() As tConductingEquipment
    
    ''' <summary>
    ''' Makes the class recursive: each tSubFunction may hold further tSubFunction children, so the
    ''' depth of the tree comes entirely from the document. Code that walks it has to recurse or
    ''' keep its own stack, treating a Nothing array as a leaf.
    ''' </summary>
    Private p_element_subfunction() As tSubFunction
    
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
    ''' Each of the three child lists is independent and may be Nothing. A subfunction with
    ''' equipment but no SubFunction children has a Nothing SubFunction array, not an empty one.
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
    
    <System.Xml.Serialization.XmlElementAttribute("ConductingEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConductingEquipment() As tConductingEquipment()
        Get
            Return Me.p_element_conductingequipment
        End Get
        Set
            Me.p_element_conductingequipment = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SubFunction", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SubFunction() As tSubFunction()
        Get
            Return Me.p_element_subfunction
        End Get
        Set
            Me.p_element_subfunction = value
        End Set
    End Property
End Class

''' <summary>
''' Describes a subnetwork by a free-text type, an optional bit-rate element and the list of access
''' points connected to it.
''' </summary>
Public Class tSubNetwork
    Inherits tNaming
    
    Private p_attribute_type As String
    
    ''' <summary>
    ''' A single optional element. It is Nothing when absent and omitted on output while Nothing.
    ''' </summary>
    Private p_element_bitrate As tBitRateInMbPerSec
    
    ''' <summary>
    ''' Each connected access point is one ConnectedAP child element. The array order follows
    ''' document order on reading and is kept on writing.
    ''' </summary>
    Private p_element_connectedap() As tConnectedAP
    
    <System.Xml.Serialization.XmlAttributeAttribute("type")>  _
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set
            Me.p_attribute_type = value
        End Set
    End Property
    
    '''    <description>Optional information about the network speed.</description>
    <System.Xml.Serialization.XmlElementAttribute("BitRate", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property BitRate() As tBitRateInMbPerSec
        Get
            Return Me.p_element_bitrate
        End Get
        Set
            Me.p_element_bitrate = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("ConnectedAP", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConnectedAP() As tConnectedAP()
        Get
            Return Me.p_element_connectedap
        End Get
        Set
            Me.p_element_connectedap = value
        End Set
    End Property
End Class

''' <summary>
''' A substation container whose VoltageLevel and Function children each form an unwrapped repeated
''' element list. tVoltageLevel in turn holds bays and functions, giving the equipment tree its next
''' level.
''' </summary>
Public Class tSubstation
    Inherits tEquipmentContainer
    
    Private p_element_voltagelevel() As tVoltageLevel
    
    Private p_element_function() As tFunction
    
    <System.Xml.Serialization.XmlElementAttribute("VoltageLevel", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property VoltageLevel() As tVoltageLevel()
        Get
            Return Me.p_element_voltagelevel
        End Get
        Set
            Me.p_element_voltagelevel = value
        End Set
    End Property
    
    ''' <summary>
    ''' The brackets escape the Visual Basic keyword Function so it can serve as a property name.
    ''' The XML element name still comes from the attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Function", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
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
''' Both limits are UInteger with no Specified flag. They read as 0 when absent and are always
''' written, 0 included.
''' </summary>
Public Class tSupSubscription
    
    ''' <summary>
    ''' UInteger accepts 0 through 4294967295, and a negative value in the XML makes reading fail.
    ''' </summary>
    Private p_attribute_maxGo As UInteger
    
    Private p_attribute_maxSv As UInteger
    
    '''    <description>Maximum number of subscribed GOOSE messages..</description>
    <System.Xml.Serialization.XmlAttributeAttribute("maxGo")>  _
    Public Property MaxGo() As UInteger
        Get
            Return Me.p_attribute_maxGo
        End Get
        Set
            Me.p_attribute_maxGo = value
        End Set
    End Property
    
    '''    <description>Maximum number of subscribed SMV messages.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("maxSv")>  _
    Public Property MaxSv() As UInteger
        Get
            Return Me.p_attribute_maxSv
        End Get
        Set
            Me.p_attribute_maxSv = value
        End Set
    End Property
End Class

''' <summary>
''' A tap changer can hold sub-equipment and equipment functions. Its type is raw text, and virtual
''' follows the same default-False-plus-flag rule as elsewhere.
''' </summary>
Public Class tTapChanger
    Inherits tPowerSystemResource
    
    Private p_attribute_type As String
    
    Private p_attribute_virtual As Boolean = false
    
    Private p_attribute_virtual_specified As Boolean = false
    
    ''' <summary>
    ''' Each tSubEquipment child carries its own phase, virtual flag and EqFunction list. This array
    ''' is Nothing when there are none.
    ''' </summary>
    Private p_element_subequipment() As tSubEquipment
    
    Private p_element_eqfunction() As tEqFunction
    
    <System.Xml.Serialization.XmlAttributeAttribute("type")>  _
    Public Property Type() As String
        Get
            Return Me.p_attribute_type
        End Get
        Set
            Me.p_attribute_type = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("virtual")>  _
    Public Property Virtual() As Boolean
        Get
            Return Me.p_attribute_virtual
        End Get
        Set
            Me.p_attribute_virtual = value
            Me.p_attribute_virtual_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property VirtualSpecified() As Boolean
        Get
            Return Me.p_attribute_virtual_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("SubEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SubEquipment() As tSubEquipment()
        Get
            Return Me.p_element_subequipment
        End Get
        Set
            Me.p_element_subequipment = value
        End Set
    End Property
    
    '''    <description>One or more associated equipment functions.</description>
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
''' Locates a terminal by a chain of names plus a connectivity node reference, all kept as raw
''' strings. Nothing here checks that they agree with each other or resolve to real elements.
''' </summary>
Public Class tTerminal
    Inherits tUnNaming
    
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so name is always written, as an empty
    ''' attribute when unset. The other name attributes stay Nothing and are left out until
    ''' assigned.
    ''' </summary>
    Private p_attribute_name As String = ""
    
    Private p_attribute_connectivityNode As String
    
    Private p_attribute_processName As String
    
    Private p_attribute_substationName As String
    
    Private p_attribute_voltageLevelName As String
    
    Private p_attribute_bayName As String
    
    Private p_attribute_cNodeName As String
    
    ''' <summary>
    ''' Every attribute in this class names the SCL namespace, so each is matched and written as a
    ''' namespace-qualified attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Name() As String
        Get
            Return Me.p_attribute_name
        End Get
        Set
            Me.p_attribute_name = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("connectivityNode", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ConnectivityNode() As String
        Get
            Return Me.p_attribute_connectivityNode
        End Get
        Set
            Me.p_attribute_connectivityNode = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("processName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property ProcessName() As String
        Get
            Return Me.p_attribute_processName
        End Get
        Set
            Me.p_attribute_processName = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("substationName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property SubstationName() As String
        Get
            Return Me.p_attribute_substationName
        End Get
        Set
            Me.p_attribute_substationName = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("voltageLevelName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property VoltageLevelName() As String
        Get
            Return Me.p_attribute_voltageLevelName
        End Get
        Set
            Me.p_attribute_voltageLevelName = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("bayName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property BayName() As String
        Get
            Return Me.p_attribute_bayName
        End Get
        Set
            Me.p_attribute_bayName = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("cNodeName", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property CNodeName() As String
        Get
            Return Me.p_attribute_cNodeName
        End Get
        Set
            Me.p_attribute_cNodeName = value
        End Set
    End Property
End Class

''' <summary>
''' Adds only an optional source attribute to what tAnyContentFromOtherNamespace already carries. An
''' unset source is Nothing and is omitted.
''' </summary>
Public Class tText
    Inherits tAnyContentFromOtherNamespace
    
    Private p_attribute_source As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("source")>  _
    Public Property Source() As String
        Get
            Return Me.p_attribute_source
        End Get
        Set
            Me.p_attribute_source = value
        End Set
    End Property
End Class

''' <summary>
''' Lists which time synchronization protocols are supported, each as an optional Boolean with its
''' own flag.
''' </summary>
Public Class tTimeSyncProt
    Inherits tServiceYesNo
    
    ''' <summary>
    ''' sntp defaults to True while c37_238 and other default to False. An element with none of
    ''' these attributes therefore reads as SNTP only, with all three Specified flags still False.
    ''' </summary>
    Private p_attribute_sntp As Boolean = true
    
    Private p_attribute_sntp_specified As Boolean = false
    
    Private p_attribute_c37_238 As Boolean = false
    
    Private p_attribute_c37_238_specified As Boolean = false
    
    Private p_attribute_other As Boolean = false
    
    Private p_attribute_other_specified As Boolean = false
    
    <System.Xml.Serialization.XmlAttributeAttribute("sntp")>  _
    Public Property Sntp() As Boolean
        Get
            Return Me.p_attribute_sntp
        End Get
        Set
            Me.p_attribute_sntp = value
            Me.p_attribute_sntp_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SntpSpecified() As Boolean
        Get
            Return Me.p_attribute_sntp_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("c37_238")>  _
    Public Property C37_238() As Boolean
        Get
            Return Me.p_attribute_c37_238
        End Get
        Set
            Me.p_attribute_c37_238 = value
            Me.p_attribute_c37_238_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property C37_238Specified() As Boolean
        Get
            Return Me.p_attribute_c37_238_specified
        End Get
    End Property
    
    '''    <description>Any other time synchronization method.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("other")>  _
    Public Property Other() As Boolean
        Get
            Return Me.p_attribute_other
        End Get
        Set
            Me.p_attribute_other = value
            Me.p_attribute_other_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property OtherSpecified() As Boolean
        Get
            Return Me.p_attribute_other_specified
        End Get
    End Property
End Class

''' <summary>
''' A transformer winding, with an optional tap changer, an optional neutral point and any number of
''' equipment functions.
''' </summary>
Public Class tTransformerWinding
    Inherits tAbstractConductingEquipment
    
    ''' <summary>
    ''' Has no Specified flag, so the enum attribute is always written. Before assignment it holds
    ''' the zero value of tTransformerWindingEnum.
    ''' </summary>
    Private p_attribute_type As tTransformerWindingEnum
    
    Private p_element_tapchanger As tTapChanger
    
    ''' <summary>
    ''' Reuses tTerminal for the neutral point, so the same name-chain attributes describe where it
    ''' connects. It is Nothing when the document has no NeutralPoint.
    ''' </summary>
    Private p_element_neutralpoint As tTerminal
    
    Private p_element_eqfunction() As tEqFunction
    
    '''    <description>Type of transformer winding.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Type() As tTransformerWindingEnum
        Get
            Return Me.p_attribute_type
        End Get
        Set
            Me.p_attribute_type = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("TapChanger", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property TapChanger() As tTapChanger
        Get
            Return Me.p_element_tapchanger
        End Get
        Set
            Me.p_element_tapchanger = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("NeutralPoint", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property NeutralPoint() As tTerminal
        Get
            Return Me.p_element_neutralpoint
        End Get
        Set
            Me.p_element_neutralpoint = value
        End Set
    End Property
    
    '''    <description>One or more associated equipment functions.</description>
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
''' Trigger options as five optional Boolean attributes, each with its own Specified flag.
''' </summary>
Public Class tTrgOps
    
    Private p_attribute_dchg As Boolean = false
    
    Private p_attribute_dchg_specified As Boolean = false
    
    Private p_attribute_qchg As Boolean = false
    
    Private p_attribute_qchg_specified As Boolean = false
    
    Private p_attribute_dupd As Boolean = false
    
    Private p_attribute_dupd_specified As Boolean = false
    
    Private p_attribute_period As Boolean = false
    
    Private p_attribute_period_specified As Boolean = false
    
    ''' <summary>
    ''' gi is the only trigger that defaults to True. An element with no attributes therefore reads
    ''' as general interrogation on and every other trigger off.
    ''' </summary>
    Private p_attribute_gi As Boolean = true
    
    Private p_attribute_gi_specified As Boolean = false
    
    '''    <description>Trigger on data change.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("dchg")>  _
    Public Property Dchg() As Boolean
        Get
            Return Me.p_attribute_dchg
        End Get
        Set
            Me.p_attribute_dchg = value
            Me.p_attribute_dchg_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DchgSpecified() As Boolean
        Get
            Return Me.p_attribute_dchg_specified
        End Get
    End Property
    
    '''    <description>Trigger on quality change.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("qchg")>  _
    Public Property Qchg() As Boolean
        Get
            Return Me.p_attribute_qchg
        End Get
        Set
            Me.p_attribute_qchg = value
            Me.p_attribute_qchg_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property QchgSpecified() As Boolean
        Get
            Return Me.p_attribute_qchg_specified
        End Get
    End Property
    
    '''    <description>Trigger on data update.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("dupd")>  _
    Public Property Dupd() As Boolean
        Get
            Return Me.p_attribute_dupd
        End Get
        Set
            Me.p_attribute_dupd = value
            Me.p_attribute_dupd_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DupdSpecified() As Boolean
        Get
            Return Me.p_attribute_dupd_specified
        End Get
    End Property
    
    '''    <description>Cyclic trigger on integrity  period.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("period")>  _
    Public Property Period() As Boolean
        Get
            Return Me.p_attribute_period
        End Get
        Set
            Me.p_attribute_period = value
            Me.p_attribute_period_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property PeriodSpecified() As Boolean
        Get
            Return Me.p_attribute_period_specified
        End Get
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("gi")>  _
    Public Property Gi() As Boolean
        Get
            Return Me.p_attribute_gi
        End Get
        Set
            Me.p_attribute_gi = value
            Me.p_attribute_gi_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property GiSpecified() As Boolean
        Get
            Return Me.p_attribute_gi_specified
        End Get
    End Property
End Class

''' <summary>
''' MustInherit base that adds an optional desc attribute on top of tBaseElement. tSettingControl
''' and tTerminal in this namespace derive from it, so both carry desc.
''' </summary>
Public MustInherit Class tUnNaming
    Inherits tBaseElement
    
    ''' <summary>
    ''' Defaults to an empty string, so Desc never returns Nothing for an unset description.
    ''' DescSpecified shows whether one was actually given or assigned.
    ''' </summary>
    Private p_attribute_desc As String = ""
    
    Private p_attribute_desc_specified As Boolean = false
    
    <System.Xml.Serialization.XmlAttributeAttribute("desc")>  _
    Public Property Desc() As String
        Get
            Return Me.p_attribute_desc
        End Get
        Set
            Me.p_attribute_desc = value
            Me.p_attribute_desc_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property DescSpecified() As Boolean
        Get
            Return Me.p_attribute_desc_specified
        End Get
    End Property
End Class

''' <summary>
''' Holds one value as element text, plus an optional setting-group number in sGroup.
''' </summary>
Public Class tVal
    
    ''' <summary>
    ''' UInteger, so 0 is the default and negative text fails to read. SGroupSpecified distinguishes
    ''' an explicit group number from an absent attribute.
    ''' </summary>
    Private p_attribute_sGroup As UInteger
    
    Private p_attribute_sGroup_specified As Boolean = false
    
    Private p_element_value As String
    
    <System.Xml.Serialization.XmlAttributeAttribute("sGroup")>  _
    Public Property SGroup() As UInteger
        Get
            Return Me.p_attribute_sGroup
        End Get
        Set
            Me.p_attribute_sGroup = value
            Me.p_attribute_sGroup_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SGroupSpecified() As Boolean
        Get
            Return Me.p_attribute_sGroup_specified
        End Get
    End Property
    
    ''' <summary>
    ''' XmlText puts Value into the element's own text rather than into an attribute or child
    ''' element. The DataType argument declares that text's schema type as normalizedString.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute(DataType:="normalizedString")>  _
    Public Property Value() As String
        Get
            Return Me.p_element_value
        End Get
        Set
            Me.p_element_value = value
        End Set
    End Property
End Class

'''    <description>Defines if values in the SCD are set as read-only.</description>
Public Class tValueHandling
    
    ''' <summary>
    ''' Defaults to False. SetToROSpecified separates an explicit False from a missing attribute.
    ''' </summary>
    Private p_attribute_setToRO As Boolean = false
    
    Private p_attribute_setToRO_specified As Boolean = false
    
    '''    <description>Defines if values in the SCD are set as read-only (in the IED configuration tool). (false= values may be changed)</description>
    <System.Xml.Serialization.XmlAttributeAttribute("setToRO")>  _
    Public Property SetToRO() As Boolean
        Get
            Return Me.p_attribute_setToRO
        End Get
        Set
            Me.p_attribute_setToRO = value
            Me.p_attribute_setToRO_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public ReadOnly Property SetToROSpecified() As Boolean
        Get
            Return Me.p_attribute_setToRO_specified
        End Get
    End Property
End Class

''' <summary>
''' Base for a decimal quantity with unit text and a multiplier. Unit, Multiplier and
''' MultiplierSpecified are Overridable so subclasses can replace them, and the value field is
''' Protected so subclasses can reach it directly.
''' </summary>
Public Class tValueWithUnit
    
    ''' <summary>
    ''' Nothing until set, and then omitted on output. The unit string is not checked against any
    ''' list.
    ''' </summary>
    Private p_attribute_unit As String
    
    ''' <summary>
    ''' Reads as None when multiplier is absent. MultiplierSpecified tells that case apart from an
    ''' explicit None.
    ''' </summary>
    Private p_attribute_multiplier As tUnitMultiplierEnum = tUnitMultiplierEnum.None
    
    Private p_attribute_multiplier_specified As Boolean = false
    
    ''' <summary>
    ''' Protected rather than Private, so derived classes can read or change the number without
    ''' going through Value. Value itself adds no logic around it.
    ''' </summary>
    Protected p_element_value As Decimal
    
    <System.Xml.Serialization.XmlAttributeAttribute("unit")>  _
    Public Overridable Property Unit() As String
        Get
            Return Me.p_attribute_unit
        End Get
        Set
            Me.p_attribute_unit = value
        End Set
    End Property
    
    '''    <description>Standardized prefix or multiple of unit according to IEC60027-1.</description>
    <System.Xml.Serialization.XmlAttributeAttribute("multiplier", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Overridable Property Multiplier() As tUnitMultiplierEnum
        Get
            Return Me.p_attribute_multiplier
        End Get
        Set
            Me.p_attribute_multiplier = value
            Me.p_attribute_multiplier_specified = true
        End Set
    End Property
    
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Overridable ReadOnly Property MultiplierSpecified() As Boolean
        Get
            Return Me.p_attribute_multiplier_specified
        End Get
    End Property
    
    ''' <summary>
    ''' The number is the element's text, read and written as xs:decimal. Decimal keeps the digits
    ''' exactly, so text such as 110.5 round-trips as 110.5 without binary rounding; text that is
    ''' not a number makes reading fail.
    ''' </summary>
    <System.Xml.Serialization.XmlTextAttribute()>  _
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
''' Inherits all of tValueWithUnit unchanged, so a Voltage element has the same unit attribute,
''' multiplier attribute and decimal text.
''' </summary>
Public Class tVoltage
    Inherits tValueWithUnit


End Class

Public Class tVoltageLevel
    Inherits tEquipmentContainer
    
    ''' <summary>
    ''' nomFreq and numPhases are kept as strings, so no numeric parsing or range check happens on
    ''' read. Callers convert them themselves.
    ''' </summary>
    Private p_attribute_nomFreq As String
    
    Private p_attribute_numPhases As String
    
    ''' <summary>
    ''' A single optional Voltage child. It is Nothing when absent, and its value and multiplier
    ''' come from tValueWithUnit.
    ''' </summary>
    Private p_element_voltage As tVoltage
    
    ''' <summary>
    ''' Each bay is one Bay child element with no wrapper element. The array is Nothing when the
    ''' voltage level has no bays.
    ''' </summary>
    Private p_element_bay() As tBay
    
    Private p_element_function() As tFunction
    
    <System.Xml.Serialization.XmlAttributeAttribute("nomFreq")>  _
    Public Property NomFreq() As String
        Get
            Return Me.p_attribute_nomFreq
        End Get
        Set
            Me.p_attribute_nomFreq = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute("numPhases")>  _
    Public Property NumPhases() As String
        Get
            Return Me.p_attribute_numPhases
        End Get
        Set
            Me.p_attribute_numPhases = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Voltage", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Voltage() As tVoltage
        Get
            Return Me.p_element_voltage
        End Get
        Set
            Me.p_element_voltage = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlElementAttribute("Bay", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public Property Bay() As tBay()
        Get
            Return Me.p_element_bay
        End Get
        Set
            Me.p_element_bay = value
        End Set
    End Property
    
    ''' <summary>
    ''' Bracketed for the same keyword reason as in tSubstation. The element name Function comes
    ''' from the attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("Function", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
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
''' A custom .NET attribute that carries one display string for whatever it decorates. With no
''' AttributeUsage on the class, the framework defaults apply: any target, one instance per target,
''' inherited by derived members. Reading the text back needs reflection, for example through
''' GetCustomAttributes.
''' </summary>
Public Class UIEnumElementDisplayText
    Inherits System.Attribute
    
    ''' <summary>
    ''' Protected so subclasses can read the text directly. The Text property reads and writes this
    ''' same field.
    ''' </summary>
    Protected theText As String
    
    ''' <summary>
    ''' The string passed where the attribute is applied arrives here and is stored exactly as
    ''' given, with no trimming or null check.
    ''' </summary>
    Public Sub New(Text As String)
        MyBase.New

        theText = Text
    End Sub
    
    Public Property Text() As String
        Get
            Return theText
        End Get
        Set
            theText = value
        End Set
    End Property
End Class
End Namespace
