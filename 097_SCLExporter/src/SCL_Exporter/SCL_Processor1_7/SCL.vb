' Adds control-block bases, a duration-in-seconds type and a display-text attribute to the
' serializable SCL model. Optional numeric attributes raise a ...Specified flag in their setters,
' and XmlSerializer writes the attribute only once that flag is set.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_7
<Serializable(), XmlInclude(GetType(tSampledValueControl)), XmlInclude(GetType(tGSEControl)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tControlWithIEDName
    Inherits tControl

    ''' <summary>
    ''' Each array entry becomes its own IEDName element. For example, {"A","B"} writes two IEDName
    ''' elements.
    ''' </summary>
    <XmlElement("IEDName", DataType:="normalizedString")> _
    Public IEDName() As String

    Private m_ConfigurationRevision As UInt32
    <XmlAttribute("confRev")> _
    Public Property ConfigurationRevision() As UInt32
        Get
            Return m_ConfigurationRevision
        End Get
        Set(ByVal value As UInt32)
            ConfigurationRevisionSpecified = True
            m_ConfigurationRevision = value
        End Set
    End Property
    <XmlIgnore()> _
    Public ConfigurationRevisionSpecified As Boolean = False

End Class

<Serializable(), XmlInclude(GetType(tLogControl)), XmlInclude(GetType(tReportControl)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public MustInherit Class tControlWithTriggerOpt
    Inherits tControl

    <XmlElement("TrgOps")> _
    Public TriggerOptions As tTrgOps

    ''' <summary>
    ''' The field starts at 0 and intgPd is left out until the setter runs. Assigning 0 writes
    ''' intgPd="0".
    ''' </summary>
    Private m_IntegrityPeriod As UInt32 = 0
    <XmlAttribute("intgPd")> _
    Public Property IntegrityPeriod() As UInt32
        Get
            Return m_IntegrityPeriod
        End Get
        Set(ByVal value As UInt32)
            IntegrityPeriodSpecified = True
            m_IntegrityPeriod = value
        End Set
    End Property
    <XmlIgnore()> _
    Public IntegrityPeriodSpecified As Boolean = False

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tDurationInSec
    Inherits tValueWithUnit
End Class

''' <summary>
''' Can only be applied to fields, such as enum members. The constructor argument and the Text
''' property share the same theText storage.
''' </summary>
<System.AttributeUsage(System.AttributeTargets.Field)> _
Public Class UIEnumElementDisplayText
    Inherits Attribute

    Protected theText As String

    Public Sub New(ByVal Text As String)
        theText = Text
    End Sub

    Property Text() As String
        Get
            Return theText
        End Get
        Set(ByVal Value As String)
            theText = Value
        End Set
    End Property

End Class
End Namespace
