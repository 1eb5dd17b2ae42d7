Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Namespace SCL_Exporter.SCL_Processor1_7

'#################################################################################################################################''
#Region "Substation"

    ' SCL.XSD, complexType name="SubFunction", type="SubFunctionDef", renamed to tSubFunction
    ' SCL.XSD, element name="SubFunction" renamed to SubFunction
    ' SCL.XML, complexType name="SubFunction", type="SubFunctionDef", renamed to tSubFunction
    ' SCL.XML, element name="SubFunction" renamed to SubFunction
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tSubFunction
        Inherits tPowerSystemResource

#Region "Member Variables"

        '/////////////////////////////////////////////////////////////////////

        ' SCL.XSD, element name="GeneralEquipment"
        ' renamed to tGeneralEquipment
        ' SCL.XML, element name="GeneralEquipment"
        <XmlElement("GeneralEquipment")> _
        Public GeneralEquipment() As tGeneralEquipment

#End Region

    End Class

    ' SCL.XSD，complexType name="GeneralEquipment", type="GeneralEquipmentDef", renamed to tGeneralEquipment
    ' SCL.XML，complexType name="GeneralEquipment", type="GeneralEquipmentDef", renamed to tGeneralEquipment
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tGeneralEquipment
        Inherits tEquipment

#Region "Member Variables"
        ' SCL.XSD，attribute name="type", type="IDS"
        <XmlAttribute("type")> _
        Public Type As String = String.Empty

#End Region

    End Class

    ' SCL.XSD, complexType name="Equipment", renamed to tEquipment
    ' abstract base of all equipment types
    <Serializable(), _
    XmlInclude(GetType(tGeneralEquipment)), _
    XmlInclude(GetType(tPowerTransformer)), _
    XmlInclude(GetType(tAbstractConductingEquipment)), _
    XmlInclude(GetType(tTransformerWinding)), _
    XmlInclude(GetType(tConductingEquipment)), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public MustInherit Class tEquipment
        Inherits tPowerSystemResource

#Region "Member Variables"
        ' SCL.XSD, noOptional, fixed="false"
        ' SCL.XML, "virtual" default="false"
        <XmlAttribute("virtual")>
        Public [Virtual] As Boolean = False
#End Region

    End Class

    ' SCL.XSD, complexType name="PowerTransformer", type="PowerTransformerDef", renamed to tPowerTransformer
    ' SCL.XSD, complexType name="TransformerWinding", type="TransformerWindingDef", renamed to tTransformerWinding
    ' SCL.XML, complexType name="PowerTransformer", renamed to tPowerTransformer
    ' SCL.XML, complexType name="TransformerWinding", renamed to tTransformerWinding
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tPowerTransformer
        Inherits tEquipment

#Region "Member Variables"
        ' SCL.XSD, element name="TransformerWinding"
        ' renamed to tTransformerWinding
        ' SCL.XML, element name="TransformerWinding"
        <XmlElement("TransformerWinding")> _
        Public TransformerWindings() As tTransformerWinding

        ' SCL.XSD， attribute name="type"
        ' renamed to tPrimaryApparatusDeviceTypesEnum
        ' SCL.XML， attribute name="type"', type="substationType"
        <XmlAttribute("type")>
        Public Type As tPrimaryApparatusDeviceTypesEnum = tPrimaryApparatusDeviceTypesEnum.PowerTransformer

#End Region

    End Class

    ' SCL.XSD, complexType name="TransformerWinding", type="TransformerWindingDef", renamed to tTransformerWinding
    ' SCL.XML, complexType name="TransformerWinding", renamed to tTransformerWinding
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tTransformerWinding
        Inherits tAbstractConductingEquipment

#Region "Member Variables"
        ' SCL.XSD, element name="TapChanger", type="TapChangerDef", minOccurs="0"
        ' renamed to tTapChanger
        ' SCL.XML, element name="TapChanger" 
        <XmlElement("TapChanger")> _
        Public TapChanger As tTapChanger

        ' SCL.XSD, attribute name="type", 
        ' renamed to tPrimaryApparatusDeviceTypesEnum
        ' SCL.XML, attribute name="type", type="substationType"
        <XmlAttribute("type")>
        Public Type As tPrimaryApparatusDeviceTypesEnum = tPrimaryApparatusDeviceTypesEnum.PowerTransformerWinding

#End Region

    End Class

    ' SCL.XSD, complexType name="TapChanger", type="TapChangerDef", renamed to tTapChanger
    ' SCL.XML, complexType name="TapChanger", renamed to tTap Changer
    <Serializable(), _
    XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class tTapChanger
        Inherits tPowerSystemResource

#Region "Member Variables"

        ' SCL.XSD, attribute name="type", 
        ' renamed to tPrimaryApparatusDeviceTypesEnum
        ' SCL.XML, complexType name="TapChanger", renamed to tTap Changer
        <XmlAttribute("type")>
        Public Type As tPrimaryApparatusDeviceTypesEnum = tPrimaryApparatusDeviceTypesEnum.LoadTapChanger

        '/////////////////////////////////////////////////////////////////////
        ' Common attributes
        ' SCL.XSD, noOptional, fixed="false"
        ' SCL.XML, "virtual" default="false"
        <XmlAttribute("virtual")>
        Public [Virtual] As Boolean = False
#End Region

    End Class

#End Region

#Region "ConductingEquipment"

#End Region

End Namespace
