' Chooses functional naming or IED-based naming, serialized as FuncName or IEDName. Unlike its
' siblings, it is an anonymous type and has no SCL namespace.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True)> _
Public Enum tHeaderNameStructure
    <System.Xml.Serialization.XmlEnumAttribute("FuncName"), UIEnumElementDisplayText("Functional Naming")> FunctionName

    <System.Xml.Serialization.XmlEnumAttribute("IEDName"), UIEnumElementDisplayText("IED Naming")> IEDName
End Enum

End Namespace
