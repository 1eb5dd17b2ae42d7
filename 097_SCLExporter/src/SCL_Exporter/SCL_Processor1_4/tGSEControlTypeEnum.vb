' Selects which of two control block kinds is written, GSSE or GOOSE. For both, the member name,
' the XML token and the display label are identical.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tGSEControlTypeEnum

    <System.Xml.Serialization.XmlEnumAttribute("GSSE"), UIEnumElementDisplayText("GSSE")> GSSE

    <System.Xml.Serialization.XmlEnumAttribute("GOOSE"), UIEnumElementDisplayText("GOOSE")> GOOSE
End Enum

End Namespace
