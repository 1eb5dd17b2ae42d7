Imports System.Xml.Serialization

' Schema 1.7's substation section: the classes of SCL_Processor1_4 that this schema's files name
' (tSubstation, tVoltageLevel, tVoltage, tBay, tConductingEquipment, tConnectivityNode), here over
' the 1.7 base classes so that one schema's types never meet the other's in the serializer.
Namespace SCL_Exporter.SCL_Processor1_7

''' <summary>
''' XmlRoot lets a substation be serialized on its own as a Substation document, as tCommunication
''' and tIED also can.
''' </summary>
<Serializable(), XmlRoot("Substation", Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tSubstation
    Inherits tEquipmentContainer

    <XmlElement("VoltageLevel")> _
    Public VoltageLevels() As tVoltageLevel

    <XmlElement("Function")> _
    Public Functions() As tFunction

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tVoltageLevel
    Inherits tEquipmentContainer

    <XmlElement("Voltage")> _
    Public Voltage As tVoltage

    <XmlElement("Bay")> _
    Public Bays() As tBay

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tVoltage
    Inherits tValueWithUnit
End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tBay
    Inherits tEquipmentContainer

    <XmlElement("ConductingEquipment")> _
    Public ConductingEquipment() As tConductingEquipment

    <XmlElement("ConnectivityNode")> _
    Public ConnectivityNodes() As tConnectivityNode

End Class


<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tConductingEquipment
    Inherits tAbstractConductingEquipment

    ''' <summary>
    ''' Plain String fields start as empty rather than Nothing, so the serializer writes them as an
    ''' empty attribute until they are assigned.
    ''' </summary>
    <XmlAttribute("type")> _
    Public Type As String = String.Empty

End Class

<Serializable(), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public Class tConnectivityNode
    Inherits tLNodeContainer

    <XmlAttribute("pathName", DataType:="normalizedString")> _
    Public PathName As String = String.Empty

End Class
End Namespace
