Imports System.IO
Imports SCLLib
Imports Xunit

Public Class SclFileTests
    Implements IDisposable

    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Private Const SCL_FILE As String =
"<?xml version=""1.0"" encoding=""utf-8""?>
<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"" version=""2007"" revision=""B"">
  <Header id=""Test"" version=""1"" revision=""A"" />
  <IED name=""IED1"" type=""P443"" manufacturer=""Zallanex"" configVersion=""1.0"" desc=""Feeder"">
    <AccessPoint name=""AP1"">
      <Server>
        <Authentication />
        <LDevice inst=""LD0"">
          <LN0 lnClass=""LLN0"" inst="""" lnType=""LLN0_T"">
            <DataSet name=""DS1"">
              <FCDA ldInst=""LD0"" prefix="""" lnClass=""GGIO"" lnInst=""1"" doName=""Ind1"" daName=""stVal"" fc=""ST"" />
              <FCDA ldInst=""LD0"" prefix="""" lnClass=""GGIO"" lnInst=""1"" doName=""Ind1"" daName=""q"" fc=""ST"" />
            </DataSet>
            <ReportControl name=""RCB1"" datSet=""DS1"" rptID=""R1"" confRev=""1"" buffered=""true"">
              <TrgOps dchg=""true"" />
              <OptFields seqNum=""true"" />
              <RptEnabled max=""2"" />
            </ReportControl>
            <GSEControl name=""GCB1"" datSet=""DS1"" appID=""G1"" confRev=""3"" />
          </LN0>
          <LN lnClass=""GGIO"" inst=""1"" lnType=""GGIO_T"" prefix="""" />
        </LDevice>
      </Server>
    </AccessPoint>
  </IED>
  <DataTypeTemplates>
    <LNodeType id=""LLN0_T"" lnClass=""LLN0""><DO name=""Mod"" type=""INC_T"" /></LNodeType>
    <LNodeType id=""GGIO_T"" lnClass=""GGIO""><DO name=""Ind1"" type=""SPS_T"" /></LNodeType>
    <DOType id=""INC_T"" cdc=""INC""><DA name=""stVal"" bType=""INT32"" fc=""ST"" /></DOType>
    <DOType id=""SPS_T"" cdc=""SPS""><DA name=""stVal"" bType=""BOOLEAN"" fc=""ST"" /><DA name=""q"" bType=""Quality"" fc=""ST"" /></DOType>
  </DataTypeTemplates>
</SCL>"

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Folder, True)
    End Sub

    <Fact>
    Public Sub ReadsIedSummaryDatasetsAndControlBlocks()
        Dim sclFile As String = Path.Combine(m_Folder, "ied1.cid")
        File.WriteAllText(sclFile, SCL_FILE)
        Dim scl As New cSCL(sclFile)

        Dim ied As cIEDIdentification = Assert.Single(scl.GenerateIEDSummary())
        Assert.Equal("IED1", ied.IEDName)
        Assert.Equal("P443", ied.IEDType)
        Assert.Equal("AP1", ied.APName)
        Assert.True(ied.HasServer)

        Dim dataSet As cDataSet_definition = Assert.Single(scl.Extract_Dataset_definitions("IED1", "AP1"))
        Assert.Equal("DS1", dataSet.Name)

        Dim report As cRCB_definition = Assert.Single(scl.Get_ReportControlBlocks("IED1", "AP1"))
        Assert.Equal("RCB1", report.Name)
        Assert.Equal("DS1", report.Dataset)
        Assert.True(report.Buffered)

        Dim goose As cGooseControlBlock = Assert.Single(scl.ExtractGooseControlBlocks("IED1", "AP1"))
        Assert.Equal("GCB1", goose.Name)
        Assert.Equal("3", goose.ConfRev)
    End Sub

    <Fact>
    Public Sub SchemaBankGivesItsLatestSchema()
        ' A bank with two versions named as the program names them: the newest by number is the one extracted.
        Dim bankFile As String = Path.Combine(m_Folder & cSchema.SCHEMAS_PATH, cSchema.SCL_SCHEMA_BANK_FILE_ED2)
        Directory.CreateDirectory(Path.GetDirectoryName(bankFile))
        For Each version As String In {"V1.7", "V03.1-2011.02.22"}
            Dim versionFolder As String = Path.Combine(m_Folder, "xsd", version)
            Directory.CreateDirectory(versionFolder)
            File.WriteAllText(Path.Combine(versionFolder, cSchema.SCL_SCHEMA_FILE), "<schema version=""" & version & """/>")
        Next

        Dim bank As New cSchema(bankFile)
        bank.CreateBlankBank()
        bank.OpenBank()
        bank.AddToBank(Path.Combine(m_Folder, "xsd", "V1.7"))
        bank.AddToBank(Path.Combine(m_Folder, "xsd", "V03.1-2011.02.22"))
        Assert.Throws(Of Exception)(Sub() bank.AddToBank(Path.Combine(m_Folder, "xsd")))
        bank.ApplyChanges()
        bank.CloseBank()

        Dim latest As String = cSchema.ExtractLatestSchema(2, m_Folder)
        Assert.Contains("V03.1-2011.02.22", File.ReadAllText(Path.Combine(latest, cSchema.SCL_SCHEMA_FILE)))
    End Sub
End Class
