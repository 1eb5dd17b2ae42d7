' Lists the two connector plug kinds, RJ45 and ST, using the same text for the member, the token
' and the label.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tPhysicalConnectionPlugs

    <System.Xml.Serialization.XmlEnumAttribute("RJ45"), UIEnumElementDisplayText("RJ45")> RJ45

    <System.Xml.Serialization.XmlEnumAttribute("ST"), UIEnumElementDisplayText("ST")> ST
End Enum

End Namespace
