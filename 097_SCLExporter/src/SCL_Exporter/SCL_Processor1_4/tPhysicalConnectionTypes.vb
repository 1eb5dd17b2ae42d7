' Lists the physical link media. Visual Basic identifiers cannot begin with a digit, so the
' 10BaseT token sits on member BaseT10, and its label reads Electrical.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tPhysicalConnectionTypes

    <System.Xml.Serialization.XmlEnumAttribute("10BaseT"), UIEnumElementDisplayText("Electrical")> BaseT10

    <System.Xml.Serialization.XmlEnumAttribute("FOC"), UIEnumElementDisplayText("Fibre Optic")> FibreOptic

    <System.Xml.Serialization.XmlEnumAttribute("Radio"), UIEnumElementDisplayText("Radio")> Radio
End Enum

End Namespace
