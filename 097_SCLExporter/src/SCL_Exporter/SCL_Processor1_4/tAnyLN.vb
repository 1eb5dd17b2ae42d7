Imports System.Xml.Serialization

Namespace SCL_Exporter.SCL_Processor1_4
''' <summary>
''' The logical node base of schema 1.4: the 1.7 one's members, but holding this schema's report and
''' log control blocks, data objects and inputs.
''' </summary>
<Serializable(), XmlInclude(GetType(tLN0)), XmlInclude(GetType(tLN)), XmlType(Namespace:="http://www.iec.ch/61850/2003/SCL")> _
Public MustInherit Class tAnyLN
    Inherits tUnNaming

    <XmlElement("DataSet")> _
    Public DataSets() As tDataSet

    <XmlElement("ReportControl")> _
    Public ReportControls() As tReportControl

    <XmlElement("LogControl")> _
    Public LogControls() As tLogControl

    <XmlElement("DOI")> _
    Public DOIs() As tDOI

    <XmlElement("Inputs")> _
    Public Inputs As tInputs

    <XmlAttribute("lnType", DataType:="normalizedString")> _
    Public LogicalNodeType As String = String.Empty

End Class
End Namespace
