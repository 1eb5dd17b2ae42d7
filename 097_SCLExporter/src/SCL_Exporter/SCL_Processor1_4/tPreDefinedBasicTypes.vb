' Enumerates the basic data types an SCL attribute may declare. Each member carries the exact
' token XmlSerializer writes and expects on read, plus a longer label for the UI, and the token
' often differs from the member name. Reading a token that is not listed here makes
' deserialization fail, so every type a file can contain needs a member.
Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4

<System.SerializableAttribute(), _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.iec.ch/61850/2003/SCL")> _
Public Enum tPreDefinedBasicTypes

    ''' <summary>
    ''' BOOLEAN is bracketed because Visual Basic keywords are case-insensitive, and the bare word
    ''' would be read as the Boolean keyword.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("BOOLEAN"), UIEnumElementDisplayText("Boolean")> [BOOLEAN]

    <System.Xml.Serialization.XmlEnumAttribute("INT8"), UIEnumElementDisplayText("8 Bit Integer")> INT8

    <System.Xml.Serialization.XmlEnumAttribute("INT16"), UIEnumElementDisplayText("16 Bit Integer")> INT16

    <System.Xml.Serialization.XmlEnumAttribute("INT24"), UIEnumElementDisplayText("24 Bit Integer")> INT24

    <System.Xml.Serialization.XmlEnumAttribute("INT32"), UIEnumElementDisplayText("32 Bit Integer")> INT32

    <System.Xml.Serialization.XmlEnumAttribute("INT128"), UIEnumElementDisplayText("128 Bit Integer")> INT128

    ''' <summary>
    ''' The unsigned members are named UINT8 to UINT32, but their tokens keep the INTnU form, so
    ''' code that compares strings must use the token and not the member name.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("INT8U"), UIEnumElementDisplayText("8 Bit Unsigned Integer")> UINT8

    <System.Xml.Serialization.XmlEnumAttribute("INT16U"), UIEnumElementDisplayText("16 Bit Unsigned Integer")> UINT16

    <System.Xml.Serialization.XmlEnumAttribute("INT24U"), UIEnumElementDisplayText("24 Bit Unsigned Integer")> UINT24

    <System.Xml.Serialization.XmlEnumAttribute("INT32U"), UIEnumElementDisplayText("32 Bit Unsigned Integer")> UINT32

    <System.Xml.Serialization.XmlEnumAttribute("FLOAT32"), UIEnumElementDisplayText("32 Bit Floating Point")> FLOAT32

    <System.Xml.Serialization.XmlEnumAttribute("FLOAT64"), UIEnumElementDisplayText("64 Bit Floating Point")> FLOAT64

    ''' <summary>
    ''' The token Enum is written for member Enumeration. A member named Enum would itself need
    ''' brackets, as Structure does below.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("Enum"), UIEnumElementDisplayText("Enumeration")> Enumeration

    ''' <summary>
    ''' Mixed-case tokens such as Dbpos and Tcmd must keep their exact casing, because matching on
    ''' read is case-sensitive.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("Dbpos"), UIEnumElementDisplayText("Double Point Position")> DoublePointPosition

    <System.Xml.Serialization.XmlEnumAttribute("Tcmd"), UIEnumElementDisplayText("Trip Command")> TripCommand

    <System.Xml.Serialization.XmlEnumAttribute("Quality"), UIEnumElementDisplayText("Quality")> Quality

    <System.Xml.Serialization.XmlEnumAttribute("Timestamp"), UIEnumElementDisplayText("Timestamp")> Timestamp

    ''' <summary>
    ''' The three visible-string sizes are separate members, so a width other than 32, 64 or 255 has
    ''' no token here.
    ''' </summary>
    <System.Xml.Serialization.XmlEnumAttribute("VisString32"), UIEnumElementDisplayText("32 Character Visible String")> VisibleString32

    <System.Xml.Serialization.XmlEnumAttribute("VisString64"), UIEnumElementDisplayText("64 Character Visible String")> VisibleString64

    <System.Xml.Serialization.XmlEnumAttribute("VisString255"), UIEnumElementDisplayText("255 Character Visible String")> VisibleString255

    <System.Xml.Serialization.XmlEnumAttribute("Octet64"), UIEnumElementDisplayText("64 Bit Octet")> Octet64

    <System.Xml.Serialization.XmlEnumAttribute("Struct"), UIEnumElementDisplayText("Structure")> [Structure]

    <System.Xml.Serialization.XmlEnumAttribute("EntryTime"), UIEnumElementDisplayText("Entry Time")> EntryTime

    <System.Xml.Serialization.XmlEnumAttribute("Unicode255"), UIEnumElementDisplayText("255 Character UniCode String")> UniCode255

End Enum

End Namespace
