Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_7
''' <summary>
''' The document root of a schema 1.7 SCL file, read and written whole by the exporter. Elements
''' this model has no class for (such as Substation) are skipped on reading.
''' </summary>
<Serializable(), XmlType(AnonymousType:=True), XmlRoot(Namespace:="http://www.iec.ch/61850/2003/SCL", IsNullable:=False)> _
Public Class SCL
    Inherits tBaseElement

    <XmlElement("Header")> _
    Public Header As tHeader

    <XmlElement("Communication")> _
    Public Communication As tCommunication

    <XmlElement("IED")> _
    Public IEDs() As tIED

    <XmlElement("DataTypeTemplates")> _
    Public DataTypeTemplates As tDataTypeTemplates

End Class
End Namespace
