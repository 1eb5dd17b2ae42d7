' Binds report settings attributes to properties for System.Xml.Serialization. It adds rptID,
' optFields, bufTime, trgOps, intgPd, resvTms and owner to the cbName and datSet inherited from
' tServiceSettings. Each attribute has a value field and a presence flag: the setter stores the
' value and raises the flag. A read-only <Name>Specified property exposes the flag, following the
' XmlSerializer naming pattern for optional members. That flag is the only record of whether a
' value was assigned rather than left at its default.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tReportSettings
    Inherits tServiceSettings

    ''' <summary>
    ''' The five enum settings start at tServiceSettingsEnum.Fix with their flags False, so a getter
    ''' returns Fix both for an absent attribute and for an explicit Fix; only the flag separates
    ''' the two cases.
    ''' </summary>
    Private p_attribute_rptID As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_rptID_specified As Boolean = False
    Private p_attribute_optFields As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_optFields_specified As Boolean = False
    Private p_attribute_bufTime As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_bufTime_specified As Boolean = False
    Private p_attribute_trgOps As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_trgOps_specified As Boolean = False
    Private p_attribute_intgPd As tServiceSettingsEnum = tServiceSettingsEnum.Fix
    Private p_attribute_intgPd_specified As Boolean = False
    ''' <summary>
    ''' resvTms and owner likewise read False when absent, the same as an explicit false.
    ''' </summary>
    Private p_attribute_resvTms As Boolean = False
    Private p_attribute_resvTms_specified As Boolean = False
    Private p_attribute_owner As Boolean = False
    Private p_attribute_owner_specified As Boolean = False

    ''' <summary>
    ''' rptID through intgPd are bound to the SCL namespace, while resvTms and owner name no
    ''' namespace, so the serializer matches the two groups under different attribute namespaces.
    ''' </summary>
    <XmlAttribute("rptID", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property RptID As tServiceSettingsEnum
        Get
            Return p_attribute_rptID
        End Get
        Set(value As tServiceSettingsEnum)
            p_attribute_rptID = value
            ' Any assignment raises the flag, including one made by the deserializer or one that
            ' repeats the default; nothing lowers it again.
            p_attribute_rptID_specified = True
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the flag itself out of the XML; having no setter, it changes only through
    ''' RptID.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property RptIDSpecified As Boolean
        Get
            Return (p_attribute_rptID_specified)
        End Get
    End Property
    <XmlAttribute("optFields", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property OptFields As tServiceSettingsEnum
        Get
            Return p_attribute_optFields
        End Get
        Set(value As tServiceSettingsEnum)
            p_attribute_optFields = value
            p_attribute_optFields_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property OptFieldsSpecified As Boolean
        Get
            Return (p_attribute_optFields_specified)
        End Get
    End Property
    <XmlAttribute("bufTime", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property BufTime As tServiceSettingsEnum
        Get
            Return p_attribute_bufTime
        End Get
        Set(value As tServiceSettingsEnum)
            p_attribute_bufTime = value
            p_attribute_bufTime_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property BufTimeSpecified As Boolean
        Get
            Return (p_attribute_bufTime_specified)
        End Get
    End Property
    <XmlAttribute("trgOps", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property TrgOps As tServiceSettingsEnum
        Get
            Return p_attribute_trgOps
        End Get
        Set(value As tServiceSettingsEnum)
            p_attribute_trgOps = value
            p_attribute_trgOps_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property TrgOpsSpecified As Boolean
        Get
            Return (p_attribute_trgOps_specified)
        End Get
    End Property
    <XmlAttribute("intgPd", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property IntgPd As tServiceSettingsEnum
        Get
            Return p_attribute_intgPd
        End Get
        Set(value As tServiceSettingsEnum)
            p_attribute_intgPd = value
            p_attribute_intgPd_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property IntgPdSpecified As Boolean
        Get
            Return (p_attribute_intgPd_specified)
        End Get
    End Property
    <XmlAttribute("resvTms")>
    Public Property ResvTms As Boolean
        Get
            Return p_attribute_resvTms
        End Get
        Set(value As Boolean)
            p_attribute_resvTms = value
            p_attribute_resvTms_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property ResvTmsSpecified As Boolean
        Get
            Return (p_attribute_resvTms_specified)
        End Get
    End Property
    <XmlAttribute("owner")>
    Public Property Owner As Boolean
        Get
            Return p_attribute_owner
        End Get
        Set(value As Boolean)
            p_attribute_owner = value
            p_attribute_owner_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property OwnerSpecified As Boolean
        Get
            Return (p_attribute_owner_specified)
        End Get
    End Property

End Class
End Namespace
