' Names the phase a value applies to, serialized as A, B, C, N, or the words all and none.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tPhaseEnum
    <System.Xml.Serialization.XmlEnumAttribute("A"), UIEnumElementDisplayText("Phase A")> PhaseA

    <System.Xml.Serialization.XmlEnumAttribute("B"), UIEnumElementDisplayText("Phase B")> PhaseB

    <System.Xml.Serialization.XmlEnumAttribute("C"), UIEnumElementDisplayText("Phase C")> PhaseC

    <System.Xml.Serialization.XmlEnumAttribute("N"), UIEnumElementDisplayText("Phase N")> PhaseN

    ''' <summary>
    ''' The whole-set tokens are lowercase while the single phases are uppercase. XmlSerializer
    ''' matches tokens by exact case, so All would not read back.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("all"), UIEnumElementDisplayText("All Phases")> AllPhases

    <System.Xml.Serialization.XmlEnumAttribute("none"), UIEnumElementDisplayText("No Phases")> NoPhases
End Enum

End Namespace
