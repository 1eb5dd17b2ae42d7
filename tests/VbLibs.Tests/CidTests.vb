Imports System.IO
Imports CIDLib
Imports Xunit

''' <summary>
''' CIDLib's jobs: a CID made for a named IED from an ICD, and that CID turned into the binary the
''' device takes and back.
''' </summary>
Public Class CidTests
    Implements IDisposable

    Private ReadOnly m_Files As New TestFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Files.Dispose()
    End Sub

    <Fact>
    Public Sub CidForANamedIedSurvivesTheBinaryRoundTrip()
        Dim icd As String = m_Files.Write("p443.icd", TestFolder.ICD.Replace("<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">", "<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"" version=""2007"" revision=""B"">"))
        Dim cid As String = Path.Combine(m_Files.Folder, "feeder1.cid")

        Call New cCIDCreator(icd).Save("FEEDER1", cid)

        Dim ied As SCLLib.cIEDIdentification = Assert.Single(New SCLLib.cSCL(cid).GenerateIEDSummary())
        Assert.Equal("FEEDER1", ied.IEDName)

        Dim binary As String = Path.Combine(m_Files.Folder, "feeder1.ccid")
        Assert.True(cCIDBin.ConvertCIDToBinary(cid, binary))
        Dim back As String = Path.Combine(m_Files.Folder, "back.cid")
        Assert.True(cCIDBin.ConvertBinaryToCID(binary, back))
        Assert.Equal(File.ReadAllText(cid), File.ReadAllText(back))
    End Sub

    <Fact>
    Public Sub AnEdition1IcdMakesNoCid()
        Dim icd As String = m_Files.Write("p443.icd", TestFolder.ICD)
        Dim cid As String = Path.Combine(m_Files.Folder, "feeder1.cid")

        Assert.ThrowsAny(Of Exception)(Sub() Call New cCIDCreator(icd).Save("FEEDER1", cid))
        Assert.False(File.Exists(cid))
    End Sub

    ''' <summary>
    ''' An edition 2 ICD whose datasets are fixed and whose report block has room for two reserved
    ''' clients, one of them given.
    ''' </summary>
    Private Function Edition2Icd() As String
        Return m_Files.Write("p443.icd", TestFolder.ICD _
            .Replace("<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">", "<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"" version=""2007"" revision=""B"">") _
            .Replace("<GOOSE max=""8"" />", "<GOOSE max=""8"" /><ConfDataSet max=""4"" modify=""false"" /><ReportSettings cbName=""Conf"" datSet=""Conf"" />") _
            .Replace("<TrgOps dchg=""true"" />", "<Private type=""oriName"">RCB1</Private><TrgOps dchg=""true"" />") _
            .Replace("<RptEnabled max=""2"" />",
                     "<RptEnabled max=""2""><Private type=""IP of Reserved Client.1"">192.168.1.50</Private>" &
                     "<Private type=""IP-SUBNET of Reserved Client.1"">255.255.255.0</Private>" &
                     "<Private type=""IP-GATEWAY of Reserved Client.1"">192.168.1.1</Private>" &
                     "<ClientLN iedName=""CLIENT1"" ldInst=""LD0"" lnClass=""IHMI"" lnInst=""1"" /></RptEnabled>"))
    End Function

    <Fact>
    Public Sub AnEdition2ExportKeepsFixedDatasetsAndAddsTheMissingReservedClient()
        Dim icd As String = Edition2Icd()
        Dim model As MCLLib.cMCLData = New MCLLib.cMCL(icd).GenerateMCLFromSCLEd2(New SCLLib.cSCL(icd).GenerateIEDSummary()(0))
        Dim cid As String = Path.Combine(m_Files.Folder, "feeder1.cid")

        Dim exporter As New SCL_DATA_MODEL.SCL_Processor3_1.cSCLExport3_1 With {.ShowMessages = False}
        Assert.True(exporter.EncodeMCLDataIntoSCL(Of SCL_DATA_MODEL.SCL_Processor3_1.SCL)(model, icd, cid), exporter.ErrorMessage)

        Dim written As String = File.ReadAllText(cid)
        Assert.Contains("<DataSet name=""DS1"">", written)
        Assert.Contains("<Private type=""IP of Reserved Client.2"">0.0.0.0</Private>", written)
    End Sub

    ''' <summary>A re-export: the ICD already holds the ExtRef that an earlier export wrote.</summary>
    <Fact>
    Public Sub AnEdition2ExportRewritesTheAttributeOfAnExistingExtRef()
        Dim icd As String = m_Files.Write("p443.icd", File.ReadAllText(Edition2Icd()).Replace("prefix="""" />",
            "prefix=""""><Inputs><ExtRef intAddr=""In1"" iedName=""IED2"" ldInst=""LD0"" lnClass=""GGIO"" lnInst=""1"" doName=""A.B"" daName=""C.D"" /></Inputs></LN>"))
        Dim model As MCLLib.cMCLData = New MCLLib.cMCL(icd).GenerateMCLFromSCLEd2(New SCLLib.cSCL(icd).GenerateIEDSummary()(0))
        model.ExternalBinding.Mapped_signals = {New MCLLib.cSignal With {.SrcPath = "IED2\LD0\GGIO1\A.B.C.D", .GoID = "IED2LD0/LLN0$GO$GCB1", .GoName = "GCB1",
                                                                       .DestPath_LD = "LD0", .DestPath_LN = "GGIO1", .DestPath_DA = "In1", .DataType = MCLLib.enumGSEBaseType.Boolean}}
        Dim cid As String = Path.Combine(m_Files.Folder, "feeder1.cid")

        Dim exporter As New SCL_DATA_MODEL.SCL_Processor3_1.cSCLExport3_1 With {.ShowMessages = False}
        Assert.True(exporter.EncodeMCLDataIntoSCL(Of SCL_DATA_MODEL.SCL_Processor3_1.SCL)(model, icd, cid), exporter.ErrorMessage)

        Assert.Contains("doName=""A.B"" daName=""C.D""", File.ReadAllText(cid))
    End Sub

    <Fact>
    Public Sub TheDraftSchemaExportPatchesReportBlocksAndKeepsFixedDatasets()
        Dim icd As String = Edition2Icd()
        Dim model As MCLLib.cMCLData = New MCLLib.cMCL(icd).GenerateMCLFromSCLEd2(New SCLLib.cSCL(icd).GenerateIEDSummary()(0))
        Dim cid As String = Path.Combine(m_Files.Folder, "feeder1.cid")

        Dim exporter As New SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.cSCLExport3_1 With {.ShowMessages = False}
        Assert.True(exporter.EncodeMCLDataIntoSCL(Of SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.SCL)(model, icd, cid), exporter.ErrorMessage)

        Dim written As String = File.ReadAllText(cid)
        Assert.Contains("<DataSet name=""DS1"">", written)
        Assert.Contains("<ReportControl name=""RCB1"" datSet=""DS1""", written)
    End Sub
End Class
