Option Explicit On
Option Strict On

Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_7

#Region "Networking"

    ' SCL.XSD, complexType name="Communication", renamed to tCommunciation
    ' SCL.XSD, element name="Communication", renamed to Communcation
    '''<date>01.03.2005</date>
    ''' <summary>
    ''' This class represents the SCL section 'Communciation'
    ''' This class was verified with SCL_Schema release: 2003-08-15 for the release 1.33
    ''' No information is available concerning the usage of this feature. It can be used to identify Subnetworks in the system. Feature implemented according SCL_Schema_1.33 release: 2003-08-15
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL"), _
    XmlRoot("Communication", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)> _
    Public Class tCommunication
        Inherits tUnNaming

#Region "Member Variables"
        ' SCL.XSD, complexType name="SubNetwork", renamed to tSubNetwork
        ' SCL.XSD, element name="SubNetwork", renamed to SubNetwork
        <XmlElement("SubNetwork")>
        Public SubNetworks() As tSubNetwork

#End Region

    End Class

    ' SCL.XSD, complexType name="SubNetwork", renamed to tSubNetwork
    ' SCL.XML, complexType name="SubNetwork", renamed to tSubNetwork
    ' SCL.XSD, element name="SubNetwork", renamed to SubNetwork
    '''<date>07.03.2005</date>
    ''' <summary>
    ''' This class represents the SCL section 'SubNetwork' it can be used to identify and group network within an station card or just networks. In the IEC 61850-1 the network between Stations is a next step. Therefor this description could be used to identify links between stations. No other informations available than those given in the Schemas and XMLs
    ''' This class was verified with SCL_Schema release: 2003-08-27 for the release 1.4
    ''' Feature implemented according SCL_Schema release: 2003-08-27 for the release 1.4
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
   Public Class tSubNetwork
        Inherits tNaming

#Region "Member Variables"

        ' SCL.XSD, element name="BitRate", type="bitRateType", minOccurs="0", 
        ' renamed to tBitRateInMbPerSec
        ' SCL.XML, element name="BitRate", renamed to BitRate
        ' hint: not implemented as attribute
        <XmlElement("BitRate")>
        Public Property BitRate As tBitRateInMbPerSec
            Get
                Return Me.m_BitRate
            End Get
            Set(value As tBitRateInMbPerSec)
                ' Any assignment sets the flag, Nothing included. A Nothing value still writes no
                ' BitRate element because the reference is null.
                Me.BitRateSpecified = True
                Me.m_BitRate = value
            End Set
        End Property
        ''' <summary>
        ''' Paired with BitRate by name and kept out of the XML by XmlIgnore. Renaming either side
        ''' breaks the pairing.
        ''' </summary>
        <XmlIgnore>
        Public BitRateSpecified As Boolean = False
        ''' <summary>
        ''' The backing field is private, so XmlSerializer reads and writes BitRate only through the
        ''' property, which keeps the flag in step.
        ''' </summary>
        Private m_BitRate As tBitRateInMbPerSec

        ' SCL.XSD, element name="ConnectedAP", type="connAPType", minOccurs="0", maxOccurs="unbounded"'
        ' renamed to tConnectedAP
        ' renamed to ConnectedAP
        <XmlElement("ConnectedAP")>
        Public Property ConnectedAccessPoints As tConnectedAP()
            Get
                Return Me.m_ConnectedAccessPoints
            End Get
            Set(value As tConnectedAP())
                ' Only Nothing clears the flag. An empty array sets it but writes no ConnectedAP
                ' element, because each array entry becomes one sibling element.
                Me.ConnectedAccessPointsSpecified = (Not value Is Nothing)
                Me.m_ConnectedAccessPoints = value
            End Set
        End Property
        <XmlIgnore>
        Public ConnectedAccessPointsSpecified As Boolean = False
        ''' <summary>
        ''' Private backing field, so all serialization passes through the property and its flag
        ''' update.
        ''' </summary>
        Private m_ConnectedAccessPoints() As tConnectedAP

        ' SCL.XSD, attribute name="type", type="normalizedString", use="optional"
        ' minLength = 1
        ' maxLength = 127
        ' SCL.XML, attribute name="type"
        <XmlAttribute("type", DataType:="normalizedString")> _
        Public Property Type As String
            Get
                Return Me.m_Type
            End Get
            Set(value As String)
                ' Empty or Nothing clears the flag, so an empty type is left out rather than
                ' written as type="".
                Me.TypeSpecified = (Not String.IsNullOrEmpty(value))
                Me.m_Type = value
            End Set
        End Property
        <XmlIgnore>
        Public TypeSpecified As Boolean = False
        ''' <summary>
        ''' Starts empty with the flag False, so no type attribute is written until a non-empty
        ''' value is assigned.
        ''' </summary>
        Private m_Type As String = String.Empty
#End Region

    End Class
#End Region

#Region "Shared Types"

    ' SCL.XSD, complexType name="value_withUnit" renamed to tValueWithUnit
    ' SCL.XML, complexType name="value_withUnit" renamed to tValueWithUnit
    ' abstract class
    '''<date>07.03.2005</date>
    ''' <summary>
    ''' Definition of type value with unit. This type is adding to any additional data type an multiplier in this scheme version. This probably just for nice look.
    ''' This class was verified with SCL_Schema release: 2003-07-09 for the release 1.3
    ''' Feature implemented according to SCL_Schema release: 2003-07-09 for the release 1.3
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
   Public Class tBitRateInMbPerSec
        Inherits tValueWithUnit
    End Class

    ' SCL.XSD, complexType name="connAPType", renamed to tConnectedIED
    ' SCL.XML, complexType name="connAPType", renamed to tConnectedIED
	'''<date>07.03.2005</date> 
    ''' <summary>
    ''' This class represents the SCL section 'ConnectedAP' it can be used to identify Access points in the System and address them by device and Access point name
    ''' This class was verified with SCL_Schema release: 2003-08-27 for the release 1.4
    ''' Feature implemented according to  SCL_Schema release: 2003-08-27 for the release 1.4
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tConnectedAP
        Inherits tUnNaming

#Region "Member Variables"

        ' SCL.XSD, element name="Address", minOccurs="0", maxOccurs="1"
        '   complexType name="P" minOccurs="0" maxOccurs="unbounded"
        '      complexType name="xxx"
        ' SCL.XML, element name="Address", renamed to Address
        '   complexType name="P" minOccurs="0" maxOccurs="unbounded"
        '       renamed to tP
        '      complexType name="xxx" renamed to tXXX
        <XmlArrayItem("P", IsNullable:=False)> _
        Public Address() As tP

        ' SCL.XSD, element name="GSE", type="GSEType", minOccurs="0", maxOccurs="unbounded"
        ' renamed tGSE
        ' SCL.XML, element name="GSE", renamed to GSE 
        <XmlElement("GSE")>
        Public Goose() As tGSE

        ' SCL.XSD, element name="SMV", type="SMVType", minOccurs="0", maxOccurs="unbounded"
        ' renamed tSMV
        ' SCL.XML, element name="SMV", renamed to SMV 
        <XmlElement("SMV")>
        Public SampledValues() As tSMV

        ' SCL.XSD, element name="PhysConn", type="PhysConnType", minOccurs="0", maxOccurs="unbounded" 
        ' renamed tPhysConn
        ' SCL.XML, element name="PhysConn", renamed to PhysConn 
        <XmlElement("PhysConn")>
        Public PhysicalConnections() As tPhysConn

        ' SCL.XSD, attribute name="iedName"
        ' SCL.XML, attribute name="iedName"
        <XmlAttribute("iedName", DataType:="normalizedString")> _
        Public IEDName As String = String.Empty

        ' SCL.XSD, attribute name="apName"
        ' SCL.XML, attribute name="apName"

        <XmlAttribute("apName", DataType:="normalizedString")> _
        Public AccessPointName As String = String.Empty

#End Region

    End Class

    ' SCL.XSD, complexType name="P", renamed to tP
    ' SCL.XML, complexType name="P", renamed to tP
    '''<date>07.03.2005</date>
    ''' <summary>
    ''' This class represents the SCL section 'connAPType\P' which is used to give information about the Address of the IED
    ''' This class was verified with SCL_Schema release: 2005-03-07 for the release 1.45
    ''' Feature implemented according to SCL_Schema release: 2005-03-07 for the release 1.45
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tP

#Region "Member Variables"
        ' SCL.XSD, extension tUnNaming.name, Not used
        ' SCL.XML, extension tUnNaming.name, Not used

        ' SCL.XSD, attribute name="type", type="addressTypeEnum"
        ' renamed to tAddressTypeEnum
        ' SCL.XML, attribute name="type"
        <XmlAttribute("type")> _
        Public Type As String = String.Empty

        ' SCL.XSD, extension tP-Content name="value", not needed
        ' SCL.XML, extension tP-Content name="value" renamed to Value
        <XmlText(DataType:="normalizedString")> _
        Public Value As String = String.Empty

#End Region

    End Class

    ' SCL.XSD, complexType name="GSE", type="GSEType", renamed to tGSE
    ' SCL.XML, complexType name="GSE", renamed to tGSE
    '''<date>09.03.2005</date>
    ''' <summary>
    ''' This class represents the SCL section 'GSE' which is used to give information about the Goose used for transmitting information between the IEDs
    ''' This class was verified with SCL_Schema release: 2003-08-27 for the release 1.4
    ''' Feature completely implemented according to SCL_Schema release: 2003-08-27 for the release 1.4
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tGSE
        Inherits tControlBlock

#Region "Member Variables"

        ' SCL.XSD, element name="MinTime", type="durationInMilliSec"
        ' renamed to tDurationInMilliSec
        ' renamed to tDurationInMilliSec
        ' SCL.XML, element name="MinTime", type="durationInMilliSec", minOccurs="0"
        ' types="durationInMilliSec"
        ' renamed to tDurationInMilliSec
        ' SCL.XML, element name="MinTime", type="durationInMilliSec" renamed to MinTime
        ' type="tDurationInMilliSec" renamed ot tDurationInMilliSec
        <XmlElement("MinTime")> _
        Public MinimumTime As tDurationInMilliSec

        ' SCL.XSD, element name="MaxTime", type="durationInMilliSec"
        ' renamed to tDurationInMilliSec
        ' renamed to tDurationInMilliSec
        ' SCL.XML, element name="MaxTime", type="durationInMilliSec", minOccurs="0"
        ' renamed to tDurationInMilliSec
        ' renamed to tDurationInMilliSec
        <XmlElement("MaxTime")>
        Public MaximumTime As tDurationInMilliSec

#End Region

    End Class

    ' SCL.XSD, complexType name="SMV", type="SMVType", renamed to tSMV
    ' SCL.XML, complexType name="SMV", renamed to tSMV
    '''<date>09.03.2005</date>
    ''' <summary>
    ''' This class represents the SCL section 'SMV' which is used to give information about the SampledValues containers used for transmitting information between the IEDs
    ''' This class was verified with SCL_Schema release: 2003-08-27 for the release 1.4
    ''' Feature completely implemented according to SCL_Schema release: 2003-08-27 for the release 1.4
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tSMV
        Inherits tControlBlock
    End Class

    ' SCL.XSD, complexType name="PhysConnType"
    ' renamed to tPhysConn
    ' SCL.XML, complexType name="PhysConnType", renamed to tPhysConn
    '''<date>09.03.2005</date>
    ''' <summary>
    ''' This class represents the SCL section 'PhysicalConnection' which is used to identify physical connections in the different services ...
    ''' This class was verified with SCL_Schema release: 2003-08-27 for the release 1.4
    ''' Feature completely implemented according to SCL_Schema release: 2003-08-27 for the release 1.4
    ''' </summary>
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tPhysConn

#Region "Member Variables"
        ' SCL.XSD extension tUnNaming.name, not used
        ' SCL.XML extension tUnNaming.name, not used

        ' SCL.XSD, element name="P"
        ' SCL.XML, element name="P"
        <XmlElement("P")> _
        Public P() As tP

        ' SCL.XSD, attribute name="type"
        ' renamed to tPhisicalConnectorTypeNamesEnum
        ' SCL.XML, attribute name="type"
        <XmlAttribute("type", DataType:="normalizedString")> _
        Public Type As String = String.Empty

#End Region

    End Class

#End Region

#Region "TopLevel"

    ''' <summary>
    ''' Every descendant is listed so that a member typed as this base can hold any of them and be
    ''' written with xsi:type. A new subtype needs an entry here before it can pass through a
    ''' base-typed member.
    ''' </summary>
    <Serializable(), _
    XmlInclude(GetType(tSubFunction)), _
    XmlInclude(GetType(tFunction)), _
    XmlInclude(GetType(tTapChanger)), _
    XmlInclude(GetType(tSubEquipment)), _
    XmlInclude(GetType(tEquipment)), _
    XmlInclude(GetType(tGeneralEquipment)), _
    XmlInclude(GetType(tPowerTransformer)), _
    XmlInclude(GetType(tAbstractConductingEquipment)), _
    XmlInclude(GetType(tTransformerWinding)), _
    XmlInclude(GetType(tConductingEquipment)), _
    XmlInclude(GetType(tEquipmentContainer)), _
    XmlInclude(GetType(tBay)), _
    XmlInclude(GetType(tVoltageLevel)), _
    XmlInclude(GetType(tSubstation)), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public MustInherit Class tPowerSystemResource
        Inherits tLNodeContainer

    End Class


    ''' <summary>
    ''' Only the three container kinds are listed. The serializer resolves a tEquipmentContainer
    ''' reference to tBay, tVoltageLevel or tSubstation from this list.
    ''' </summary>
    <Serializable(), _
    XmlInclude(GetType(tBay)), _
    XmlInclude(GetType(tVoltageLevel)), _
    XmlInclude(GetType(tSubstation)), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public MustInherit Class tEquipmentContainer
        Inherits tPowerSystemResource

        '/////////////////////////////////////////////////////////////////////
        ' Substation configuration elements
        #Region "Substation configuration elements"

        ' SCL.XSD, element name="PowerTransformer"
        ' renamed to tPowerTransformer
        ' SCL.XML, element name="PowerTransformer"
        <XmlElement("PowerTransformer")> _
        Public PowerTransformers() As tPowerTransformer

        ' SCL.XSD, element name="GeneralEquipment"
        ' SCL.XML, element name="GeneralEquipment" 
        <XmlElement("GeneralEquipment")> _
        Public GeneralEquipment() As tGeneralEquipment

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Protected because the class is MustInherit. XmlSerializer only creates the concrete
        ''' containers.
        ''' </summary>
        Protected Sub New()
        End Sub

#End Region

    End Class

#End Region

End Namespace
