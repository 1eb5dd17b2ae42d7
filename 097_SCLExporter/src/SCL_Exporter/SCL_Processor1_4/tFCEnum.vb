' Defines the functional-constraint codes in the SCL namespace. XmlSerializer writes each member
' as its two-letter token, such as ST or CF, and UIEnumElementDisplayText supplies the label the
' user sees.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tFCEnum

    ''' <summary>
    ''' The member name, the token and the label can all differ, as with StatusInformation, ST and
    ''' Status. Only the token reaches the file, so a member can be renamed without changing the
    ''' output.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("ST"), UIEnumElementDisplayText("Status")> StatusInformation

    <System.Xml.Serialization.XmlEnumAttribute("MX"), UIEnumElementDisplayText("Measurands")> Measurands

    <System.Xml.Serialization.XmlEnumAttribute("CO"), UIEnumElementDisplayText("Control")> Control

    <System.Xml.Serialization.XmlEnumAttribute("SP"), UIEnumElementDisplayText("SetPoint")> [SetPoint]

    <System.Xml.Serialization.XmlEnumAttribute("SG"), UIEnumElementDisplayText("Setting Group")> SettingGroup

    <System.Xml.Serialization.XmlEnumAttribute("SE"), UIEnumElementDisplayText("Setting Group Editable")> SettingGroupEditable

    <System.Xml.Serialization.XmlEnumAttribute("SV"), UIEnumElementDisplayText("Substitution")> Substitution

    <System.Xml.Serialization.XmlEnumAttribute("CF"), UIEnumElementDisplayText("Configuration")> Configuration

    <System.Xml.Serialization.XmlEnumAttribute("DC"), UIEnumElementDisplayText("Description")> Description

    <System.Xml.Serialization.XmlEnumAttribute("EX"), UIEnumElementDisplayText("Extended Definition")> ExtendedDefinition

End Enum

End Namespace
