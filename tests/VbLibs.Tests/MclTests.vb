Imports System.Linq
Imports MCLLib
Imports Xunit

''' <summary>
''' MCLLib's jobs: the configuration model of one IED built from its ICD, and the binary MCB file
''' written from that model and read back.
''' </summary>
Public Class MclTests
    Implements IDisposable

    Private ReadOnly m_Files As New TestFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Files.Dispose()
    End Sub

    <Fact>
    Public Sub ModelFromIcdSurvivesTheMcbRoundTrip()
        Dim icd As String = m_Files.Write("p443.icd", TestFolder.ICD)
        Dim ied As SCLLib.cIEDIdentification = New SCLLib.cSCL(icd).GenerateIEDSummary()(0)

        Dim model As cMCLData = New cMCL(icd).GenerateMCLFromSCL(ied)

        Assert.Equal("TEMPLATE", model.IEDDetails.IEDName)
        Assert.Equal(1, model.Version.Major_version)
        Assert.Equal(1, model.Version.Minor_version)
        Assert.Equal("192.168.1.10", model.CommunicationsConfig.Addresses.IPAddress)

        Dim mcb As String = m_Files.Write("p443.mcl", "")
        Dim codec As New cMCB() With {.ShowMessages = False}
        Assert.True(codec.EncodeMCLToMCB(model, ied, mcb), codec.ErrorMessage)

        Dim decoded As New cMCLData()
        Dim decodedIed As New SCLLib.cIEDIdentification()
        Assert.True(codec.DecodeMCLFromMCB(mcb, decoded, decodedIed), codec.ErrorMessage)
        Assert.Equal("TEMPLATE", decoded.IEDDetails.IEDName)
        Assert.Equal("192.168.1.10", decoded.CommunicationsConfig.Addresses.IPAddress)
    End Sub

    <Fact>
    Public Sub SignedValueAbove127SurvivesTheMcbRoundTrip()
        Dim icd As String = m_Files.Write("p443.icd", TestFolder.ICD)
        Dim ied As SCLLib.cIEDIdentification = New SCLLib.cSCL(icd).GenerateIEDSummary()(0)
        Dim model As cMCLData = New cMCL(icd).GenerateMCLFromSCL(ied)
        model.Configurable_DA.Definitions = {New cConf_DA With {.DA_LD = "LD0", .DA_LN = "LLN0", .DA_FC = "CF",
                                                                .Name = "Mod.stVal", .Datatype = enumBaseDataType.INT32, .Value = 200}}

        Dim mcb As String = m_Files.Write("p443.mcl", "")
        Dim codec As New cMCB() With {.ShowMessages = False}
        Assert.True(codec.EncodeMCLToMCB(model, ied, mcb), codec.ErrorMessage)

        Dim decoded As New cMCLData()
        Assert.True(codec.DecodeMCLFromMCB(mcb, decoded, New SCLLib.cIEDIdentification()), codec.ErrorMessage)
        Assert.Equal(200, CInt(decoded.Configurable_DA.Definitions.Single(Function(d) d.Name = "Mod.stVal").Value))
    End Sub

    <Fact>
    Public Sub SummaryWritesEachSntpServersOwnAddress()
        Dim icd As String = m_Files.Write("p443.icd", TestFolder.ICD)
        Dim ied As SCLLib.cIEDIdentification = New SCLLib.cSCL(icd).GenerateIEDSummary()(0)
        Dim model As cMCLData = New cMCL(icd).GenerateMCLFromSCL(ied)
        model.SNTPConfig.SNTPServers = {New cSNTPServer With {.IPAddress = "10.0.0.5"}}

        Dim summary As String = m_Files.Write("summary.xml", "")
        Call New cMCLSummary_XML().Execute(ied, model, summary)

        Dim address = System.Xml.Linq.XDocument.Load(summary).Descendants("SNTPServer").Single().Element("IP").Element("IPAddress")
        Assert.Equal("10.0.0.5", address.Value)
    End Sub
End Class
