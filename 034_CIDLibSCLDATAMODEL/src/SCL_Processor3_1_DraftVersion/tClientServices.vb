Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    ''' <summary>
    ''' Client-side service options. Each Boolean has a Specified flag; the max values do not.
    ''' </summary>
    Public Class tClientServices

        ''' <summary>
        ''' The False default is not written until the setter runs.
        ''' </summary>
        Private p_attribute_goose As Boolean = False

        ''' <summary>
        ''' Paired with goose by the XmlSerializer Specified naming rule through GooseSpecified.
        ''' While this is False, goose is left out whatever its value.
        ''' </summary>
        Private p_attribute_goose_specified As Boolean = False

        Private p_attribute_gsse As Boolean = False

        Private p_attribute_gsse_specified As Boolean = False

        ''' <summary>
        ''' The bufReport, unbufReport, readLog, sv and supportsLdName pairs below follow the goose
        ''' pattern. Each flag starts False, turns True on the first assignment, and nothing shown
        ''' resets it.
        ''' </summary>
        Private p_attribute_bufReport As Boolean = False

        Private p_attribute_bufReport_specified As Boolean = False

        Private p_attribute_unbufReport As Boolean = False

        Private p_attribute_unbufReport_specified As Boolean = False

        Private p_attribute_readLog As Boolean = False

        Private p_attribute_readLog_specified As Boolean = False

        Private p_attribute_sv As Boolean = False

        Private p_attribute_sv_specified As Boolean = False

        Private p_attribute_supportsLdName As Boolean = False

        Private p_attribute_supportsLdName_specified As Boolean = False

        ''' <summary>
        ''' Kept as text, so no range or number check is done. Written whenever it is not Nothing.
        ''' </summary>
        Private p_attribute_maxAttributes As String

        ''' <summary>
        ''' Same text rule as maxAttributes. With no Specified flag, omission depends only on the
        ''' field being Nothing.
        ''' </summary>
        Private p_attribute_maxReports As String

        Private p_attribute_maxGOOSE As String

        Private p_attribute_maxSMV As String

        ''' <summary>
        ''' Nothing by default, so no TimeSyncProt child is written until one is assigned.
        ''' </summary>
        Private p_element_timesyncprot As tTimeSyncProt

        ''' <summary>
        ''' Attributes are written in declaration order, from goose through maxSMV, and any Boolean
        ''' whose flag is still False is skipped.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="goose")> _
        Public Property Goose() As Boolean
            Get
                Return p_attribute_goose
            End Get
            Set(value As Boolean)
                p_attribute_goose = value
                ' Any assignment marks goose as set, so Goose = False writes goose="false". The
                ' flag is never cleared.
                p_attribute_goose_specified = True
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore stops the flag from being written as an attribute of its own, yet the
        ''' serializer still reads it by name to decide whether goose appears. It has no setter, so
        ''' only assigning Goose raises it. Deserialization does that when goose is in the input, so
        ''' a read followed by a write keeps exactly the Boolean attributes that were present.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public ReadOnly Property GooseSpecified() As Boolean
            Get
                Return p_attribute_goose_specified
            End Get
        End Property

        ''' <summary>
        ''' For a new object, gsse is absent from the output. After Gsse = False it is written as
        ''' gsse="false", even though the value has not changed.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="gsse")> _
        Public Property Gsse() As Boolean
            Get
                Return p_attribute_gsse
            End Get
            Set(value As Boolean)
                p_attribute_gsse = value
                ' Same rule as Goose: setting False still writes gsse.
                p_attribute_gsse_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property GsseSpecified() As Boolean
            Get
                Return p_attribute_gsse_specified
            End Get
        End Property

        <XmlAttributeAttribute(AttributeName:="bufReport")> _
        Public Property BufReport() As Boolean
            Get
                Return p_attribute_bufReport
            End Get
            Set(value As Boolean)
                p_attribute_bufReport = value
                ' Same rule as Goose: setting False still writes bufReport.
                p_attribute_bufReport_specified = True
            End Set
        End Property

        ''' <summary>
        ''' Example: on a new object, BufReport = True then BufReport = False leaves the value False
        ''' and the flag True, so bufReport="false" is written.
        ''' </summary>
        <XmlIgnoreAttribute()>
        Public ReadOnly Property BufReportSpecified() As Boolean
            Get
                Return p_attribute_bufReport_specified
            End Get

        End Property

        <XmlAttributeAttribute(AttributeName:="unbufReport")> _
        Public Property UnbufReport() As Boolean
            Get
                Return p_attribute_unbufReport
            End Get
            Set(value As Boolean)
                p_attribute_unbufReport = value
                ' Same rule as Goose: setting False still writes unbufReport.
                p_attribute_unbufReport_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property UnbufReportSpecified() As Boolean
            Get
                Return p_attribute_unbufReport_specified
            End Get

        End Property

        ''' <summary>
        ''' An object read from XML without readLog keeps ReadLogSpecified False, and ReadLog reads
        ''' as False.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="readLog")> _
        Public Property ReadLog() As Boolean
            Get
                Return p_attribute_readLog
            End Get
            Set(value As Boolean)
                p_attribute_readLog = value
                ' Same rule as Goose: setting False still writes readLog.
                p_attribute_readLog_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property ReadLogSpecified() As Boolean
            Get
                Return p_attribute_readLog_specified
            End Get

        End Property

        <XmlAttributeAttribute(AttributeName:="sv")> _
        Public Property Sv() As Boolean
            Get
                Return p_attribute_sv
            End Get
            Set(value As Boolean)
                p_attribute_sv = value
                ' Same rule as Goose: setting False still writes sv.
                p_attribute_sv_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property SvSpecified() As Boolean
            Get
                Return p_attribute_sv_specified
            End Get
        End Property

        ''' <summary>
        ''' Same flag rule as Goose. SupportsLdNameSpecified is the only way to tell an unset False
        ''' from an assigned one.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="supportsLdName")> _
        Public Property SupportsLdName() As Boolean
            Get
                Return p_attribute_supportsLdName
            End Get
            Set(value As Boolean)
                p_attribute_supportsLdName = value
                ' Same rule as Goose: setting False still writes supportsLdName.
                p_attribute_supportsLdName_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property SupportsLdNameSpecified() As Boolean
            Get
                Return p_attribute_supportsLdName_specified
            End Get
        End Property

        ''' <summary>
        ''' Assigning "64" writes maxAttributes="64". A value like "many" is written just the same,
        ''' because the property only stores text.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="maxAttributes")> _
        Public Property MaxAttributes() As String
            Get
                Return p_attribute_maxAttributes
            End Get
            Set(value As String)
                p_attribute_maxAttributes = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="maxReports")> _
        Public Property MaxReports() As String
            Get
                Return p_attribute_maxReports
            End Get
            Set(value As String)
                p_attribute_maxReports = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="maxGOOSE")> _
        Public Property MaxGOOSE() As String
            Get
                Return p_attribute_maxGOOSE
            End Get
            Set(value As String)
                p_attribute_maxGOOSE = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="maxSMV")> _
        Public Property MaxSMV() As String
            Get
                Return p_attribute_maxSMV
            End Get
            Set(value As String)
                p_attribute_maxSMV = value
            End Set
        End Property

        ''' <summary>
        ''' A single optional child; Nothing omits it.
        ''' </summary>
        <XmlElementAttribute(ElementName:="TimeSyncProt", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property TimeSyncProt() As tTimeSyncProt
            Get
                ' Returns the stored instance itself, so edits made through it change what is
                ' written next.
                Return p_element_timesyncprot
            End Get
            Set(value As tTimeSyncProt)
                p_element_timesyncprot = value
            End Set
        End Property

    End Class
End Namespace
