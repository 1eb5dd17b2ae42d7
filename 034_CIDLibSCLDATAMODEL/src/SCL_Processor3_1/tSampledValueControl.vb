' Binds a sampled-value control element's attributes and its SmvOpts and Protocol children to
' properties for System.Xml.Serialization, on top of members inherited from tControlWithIEDName.
' The optional value-type attributes multicast, nofASDU, smpMod and securityEnable each pair a
' field with a flag. The setter raises that flag and a <Name>Specified property exposes it. smvID,
' smpRate and the two children have no flag. Values are stored as given, with no checks between
' them.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tSampledValueControl
    Inherits tControlWithIEDName

    Private p_attribute_smvID As String
    ''' <summary>
    ''' multicast starts True with its flag False, so Multicast reads True when the attribute is
    ''' absent.
    ''' </summary>
    Private p_attribute_multicast As Boolean = True
    Private p_attribute_multicast_specified As Boolean = False
    ''' <summary>
    ''' smpRate has no Specified companion, so an absent attribute and an explicit 0 read alike, and
    ''' the serializer writes it even when never set.
    ''' </summary>
    Private p_attribute_smpRate As UInteger
    ''' <summary>
    ''' nofASDU reads 0 until set; NofASDUSpecified records whether it was assigned.
    ''' </summary>
    Private p_attribute_nofASDU As UInteger
    Private p_attribute_nofASDU_specified As Boolean = False
    ''' <summary>
    ''' smpMod defaults to tSmpMod.SmpPerPeriod and securityEnable to
    ''' tPredefinedTypeOfSecurityEnum.None, so those values are returned for absent attributes.
    ''' </summary>
    Private p_attribute_smpMod As tSmpMod = tSmpMod.SmpPerPeriod
    Private p_attribute_smpMod_specified As Boolean = False
    Private p_attribute_securityEnable As tPredefinedTypeOfSecurityEnum = tPredefinedTypeOfSecurityEnum.None
    Private p_attribute_securityEnable_specified As Boolean = False
    ''' <summary>
    ''' Both children start as Nothing and remain so when absent; SmvOpts is a single element, not
    ''' an array.
    ''' </summary>
    Private p_element_smvopts As SmvOpts
    Private p_element_protocol As tProtocol

    <XmlAttribute("smvID", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SmvID As String
        Get
            Return p_attribute_smvID
        End Get
        Set(value As String)
            p_attribute_smvID = value
        End Set
    End Property
    ''' <summary>
    ''' multicast, smpRate and nofASDU name no namespace, unlike smvID, smpMod and securityEnable,
    ''' which are bound to the SCL namespace.
    ''' </summary>
    <XmlAttribute("multicast")>
    Public Property Multicast As Boolean
        Get
            Return p_attribute_multicast
        End Get
        Set(value As Boolean)
            p_attribute_multicast = value
            p_attribute_multicast_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property MulticastSpecified As Boolean
        Get
            Return (p_attribute_multicast_specified)
        End Get
    End Property
    <XmlAttribute("smpRate")>
    Public Property SmpRate As UInteger
        Get
            Return p_attribute_smpRate
        End Get
        Set(value As UInteger)
            p_attribute_smpRate = value
        End Set
    End Property

    <XmlAttribute("nofASDU")>
    Public Property NofASDU As UInteger
        Get
            Return p_attribute_nofASDU
        End Get
        Set(value As UInteger)
            p_attribute_nofASDU = value
            p_attribute_nofASDU_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property NofASDUSpecified As Boolean
        Get
            Return (p_attribute_nofASDU_specified)
        End Get
    End Property
    <XmlAttribute("smpMod", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SmpMod As tSmpMod
        Get
            Return p_attribute_smpMod
        End Get
        Set(value As tSmpMod)
            p_attribute_smpMod = value
            p_attribute_smpMod_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property SmpModSpecified As Boolean
        Get
            Return (p_attribute_smpMod_specified)
        End Get
    End Property

    <XmlAttribute("securityEnable", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SecurityEnable As tPredefinedTypeOfSecurityEnum
        Get
            Return p_attribute_securityEnable
        End Get
        Set(value As tPredefinedTypeOfSecurityEnum)
            p_attribute_securityEnable = value
            p_attribute_securityEnable_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property SecurityEnableSpecified As Boolean
        Get
            Return (p_attribute_securityEnable_specified)
        End Get
    End Property

    <XmlElement("SmvOpts", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SmvOpts As SmvOpts
        Get
            Return p_element_smvopts
        End Get
        Set(value As SmvOpts)
            p_element_smvopts = value
        End Set
    End Property

    <XmlElement("Protocol", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Protocol As tProtocol
        Get
            Return p_element_protocol
        End Get
        Set(value As tProtocol)
            p_element_protocol = value
        End Set
    End Property
End Class
End Namespace
