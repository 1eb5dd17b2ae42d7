' Maps the two SCL association kinds to the lowercase tokens pre-established and predefined, which
' XmlSerializer writes and reads, and gives each a label for display.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tAssociationKindEnum

    <System.Xml.Serialization.XmlEnumAttribute("pre-established"), UIEnumElementDisplayText("Pre-Established")> PreEstablished

    <System.Xml.Serialization.XmlEnumAttribute("predefined"), UIEnumElementDisplayText("Pre-Defined")> PreDefined

End Enum


End Namespace
