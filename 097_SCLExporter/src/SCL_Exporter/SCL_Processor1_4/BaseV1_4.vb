Imports System.Xml.Serialization

' Schema 1.4's base classes: the ones of SCL_Processor1_7 that this schema's classes derive from, here
' in this namespace so that a 1.4 file is read and written with 1.4 types only (the serializer refuses
' two types of one XML name).
Namespace SCL_Exporter.SCL_Processor1_4
   ''' <summary>
   '''   <para>
   '''     An abstract class for elements without a name but with an optional description
   '''   </para>
   '''   <para>
   '''     Xml element: "UnNaming"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tDO))>
   <XmlInclude(GetType(tAbstractDataAttribute))>
   <XmlInclude(GetType(tBDA))>
   <XmlInclude(GetType(tDA))>
   <XmlInclude(GetType(tCommunication))>
   <XmlInclude(GetType(tSCLControl))>
   <XmlInclude(GetType(tSettingControl))>
   <XmlInclude(GetType(tInputs))>
   <XmlInclude(GetType(tDAI))>
   <XmlInclude(GetType(tSDI))>
   <XmlInclude(GetType(tDOI))>
   <XmlInclude(GetType(tControlBlock))>
   <XmlInclude(GetType(tSMV))>
   <XmlInclude(GetType(tGSE))>
   <XmlInclude(GetType(tConnectedAP))>
   <XmlInclude(GetType(tRptEnabled))>
   <XmlInclude(GetType(tAnyLN))>
   <XmlInclude(GetType(tLN0))>
   <XmlInclude(GetType(tLN))>
   <XmlInclude(GetType(tLDevice))>
   <XmlInclude(GetType(tServer))>
   <XmlInclude(GetType(tTerminal))>
   <XmlInclude(GetType(tLNode))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tUnNaming
      Inherits tBaseElement

      Private m_Desc As String = String.Empty

      <XmlIgnore>
      Public DescriptionSpecified As Boolean = False
      ''' <summary>
      '''   Linguistic Description.
      ''' </summary>
      <XmlAttribute("desc", DataType:="normalizedString")>
      Public Property Description As String
         Get
            Return m_Desc
         End Get
         Set(value As String)
            ' Nothing or String.Empty keeps desc out of every element derived from tUnNaming.
            DescriptionSpecified = Not String.IsNullOrEmpty(value)
            m_Desc = value
         End Set
      End Property

      Protected Sub New()
      End Sub

   End Class

   ''' <summary>
   '''   <para>
   '''     An abstract class for naming purposes
   '''   </para>
   '''   <para>
   '''     Xml element: "Naming"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tSDO))>
   <XmlInclude(GetType(tSubNetwork))>
   <XmlInclude(GetType(tControl))>
   <XmlInclude(GetType(tControlWithIEDName))>
   <XmlInclude(GetType(tSampledValueControl))>
   <XmlInclude(GetType(tGSEControl))>
   <XmlInclude(GetType(tControlWithTriggerOpt))>
   <XmlInclude(GetType(tLogControl))>
   <XmlInclude(GetType(tReportControl))>
   <XmlInclude(GetType(tDataSet))>
   <XmlInclude(GetType(tAccessPoint))>
   <XmlInclude(GetType(tIED))>
   <XmlInclude(GetType(tLNodeContainer))>
   <XmlInclude(GetType(tConnectivityNode))>
   <XmlInclude(GetType(tPowerSystemResource))>
   <XmlInclude(GetType(tSubFunction))>
   <XmlInclude(GetType(tFunction))>
   <XmlInclude(GetType(tTapChanger))>
   <XmlInclude(GetType(tSubEquipment))>
   <XmlInclude(GetType(tEquipment))>
   <XmlInclude(GetType(tGeneralEquipment))>
   <XmlInclude(GetType(tPowerTransformer))>
   <XmlInclude(GetType(tAbstractConductingEquipment))>
   <XmlInclude(GetType(tTransformerWinding))>
   <XmlInclude(GetType(tConductingEquipment))>
   <XmlInclude(GetType(tEquipmentContainer))>
   <XmlInclude(GetType(tBay))>
   <XmlInclude(GetType(tVoltageLevel))>
   <XmlInclude(GetType(tSubstation))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tNaming
      Inherits tBaseElement

      ''' <summary>
      '''   Object name of an instance: Data Object / Data Set /
      '''   Substation / etc.
      ''' </summary>
      <XmlAttribute("name", DataType:="normalizedString")>
      Public Name As String

      Private m_Desc As String = String.Empty

      <XmlIgnore>
      Public DescriptionSpecified As Boolean = False
      ''' <summary>
      '''   Linguistic Description.
      ''' </summary>
      <XmlAttribute("desc", DataType:="normalizedString")>
      Public Property Description As String
         Get
            Return m_Desc
         End Get
         Set(value As String)
            ' Nothing or String.Empty keeps desc out of the element.
            DescriptionSpecified = Not String.IsNullOrEmpty(value)
            m_Desc = value
         End Set
      End Property

      Protected Sub New()
         ' name is always written, empty until set.
         Name = String.Empty
      End Sub

   End Class

   ''' <summary>
   '''   This element is used for the definition of data sets. A data set consists of zero or more Functional
   '''   Constrained Data Attributes (FCDA elements).
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tDataSet
      Inherits tNaming

      ''' <summary>
      '''   Array of pointers to data attributes defined in an instantiated data.
      ''' </summary>
      <XmlElement("FCDA")>
      Public FCDAs() As tFCDA
   End Class

   ''' <summary>
   ''' This is an base class for all Control elements, which represent the possibility for the retrieval
   ''' of IED data.
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tControlWithIEDName))>
   <XmlInclude(GetType(tSampledValueControl))>
   <XmlInclude(GetType(tGSEControl))>
   <XmlInclude(GetType(tControlWithTriggerOpt))>
   <XmlInclude(GetType(tLogControl))>
   <XmlInclude(GetType(tReportControl))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tControl
      Inherits tNaming


      Private m_DataSetName As String = String.Empty

      <XmlIgnore>
      Public DataSetNameSpecified As Boolean = False
      ''' <summary>
      '''   Name of the referenced data set.
      ''' </summary>
      <XmlAttribute("datSet", DataType:="normalizedString")>
      Public Property DataSetName As String
         Get
            Return m_DataSetName
         End Get
         Set(value As String)
            m_DataSetName = value
            ' The flag follows the stored value. Nothing or String.Empty leaves datSet out, so a
            ' control without a data set writes no datSet attribute.
            DataSetNameSpecified = Not String.IsNullOrEmpty(value)
         End Set
      End Property

      ''' <summary>
      ''' A new control starts with no data set name and the flag False.
      ''' </summary>
      Protected Sub New()
      End Sub
   End Class

   ''' <summary>
   '''   <para>
   '''     This class defines the common attributes and elements of GOOSE and SampleValue Control Blocks within SCL.
   '''   </para>
   '''   <para>
   '''     Xml element: "ControlBlock"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlInclude(GetType(tSMV))>
   <XmlInclude(GetType(tGSE))>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public MustInherit Class tControlBlock
      Inherits tUnNaming

      ''' <summary>
      '''   Address of the control block.
      ''' </summary>
      <XmlArrayItem("P", IsNullable:=False)>
      Public Address() As tP

      ''' <summary>
      '''   Instance name of the logical device containing the control block.
      ''' </summary>
      <XmlAttribute("ldInst", DataType:="normalizedString")>
      Public LogicalDeviceInstance As String

      ''' <summary>
      '''   Object name of the control block.
      ''' </summary>
      <XmlAttribute("cbName", DataType:="normalizedString")>
      Public Name As String

      ''' <summary>
      ''' ldInst and cbName are plain fields, so both are always written, empty until set.
      ''' </summary>
      Protected Sub New()
         LogicalDeviceInstance = String.Empty
         Name = String.Empty
      End Sub
   End Class

   ''' <summary>
   '''   <para>Defines information for IEDs which represent report clients.
   '''   </para>
   '''   <para>
   '''     Xml element: "RptEnabled"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tRptEnabled
      Inherits tUnNaming

      ''' <summary>
      '''   Maximum number of clients that this report client IED(instance in the specific IED section of the project) supports.
      ''' </summary>
      <XmlElement("ClientLN")>
      Public ClientLogicalNodes() As tClientLN

      ''' <summary>
      ''' Starts at 1, but max is written only after Maximum is assigned. A file without max reads
      ''' back as 1.
      ''' </summary>
      Private m_Maximum As UInteger = 1

      <XmlIgnore>
      Public MaximumSpecified As Boolean = False

      <XmlAttribute("max")>
      Public Property Maximum As UInteger
         Get
            Return m_Maximum
         End Get
         Set(value As UInteger)
            ' Any assignment writes max, including 1.
            MaximumSpecified = True
            m_Maximum = value
         End Set
      End Property


   End Class

   ''' <summary>
   '''   Time definitions in milliseconds
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tDurationInMilliSec
      Inherits tValueWithUnit

      Public Sub New()
      End Sub
   End Class

   ''' <summary>
   '''   <para>
   '''     This class defines the attributes and elements of the SCL Control element.
   '''   </para>
   '''   <para>
   '''     Xml element: "Control"
   '''   </para>
   ''' </summary>
   <Serializable()>
   <XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")>
   Public Class tSCLControl
      Inherits tUnNaming

   End Class

<Serializable(), XmlInclude(GetType(tSampledValueControl)), XmlInclude(GetType(tGSEControl)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tControlWithIEDName
    Inherits tControl

    ''' <summary>
    ''' Each array entry becomes its own IEDName element, holding the name as element text rather
    ''' than as an attribute.
    ''' </summary>
    <XmlElement("IEDName", DataType:="normalizedString")> _
    Public IEDName() As String

    ''' <summary>
    ''' confRev is written once assigned, even when the value is 0, because the flag tracks
    ''' assignment rather than value.
    ''' </summary>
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
    ''' intgPd starts at 0 and stays unwritten until assigned. Reading a file that contains it sets
    ''' the flag, so it is written back.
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
End Namespace
