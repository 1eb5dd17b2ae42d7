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

    ' Optional parts left out: a GSEControl without confRev, a signal list without a trailing comma,
    ' a rangeC limit without a min part.
    Private Const MODEL_FILE As String =
"<?xml version=""1.0"" encoding=""utf-8""?>
<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">
  <IED name=""IED1"">
    <AccessPoint name=""AP1"">
      <Server>
        <LDevice inst=""LD0"">
          <LN0 lnClass=""LLN0"" inst="""" lnType=""LLN0_T"">
            <DataSet name=""DS1"">
              <FCDA ldInst=""LD0"" prefix="""" lnClass=""GGIO"" lnInst=""1"" fc=""ST"" />
              <FCDA ldInst=""LD0"" prefix="""" lnClass=""GGIO"" lnInst=""1"" doName=""Ind1"" fc=""MX"" />
            </DataSet>
            <GSEControl name=""GCB1"" appID=""G1"" />
          </LN0>
          <LN lnClass=""GGIO"" inst=""1"" lnType=""GGIO_T"" prefix="""">
            <Private type=""FennoZa-BindableSignals"">Ind1, Ind2</Private>
          </LN>
          <LN lnClass=""MMXU"" inst=""1"" lnType=""MMXU_T"" prefix="""">
            <DOI name=""TotW""><SDI name=""rangeC""><Private type=""ConfigurableAttributes"">max:40</Private></SDI></DOI>
            <DOI name=""TotVAr""><SDI name=""rangeC""><Private type=""ConfigurableAttributes"">min:-5,max:10</Private></SDI></DOI>
          </LN>
        </LDevice>
      </Server>
    </AccessPoint>
  </IED>
  <DataTypeTemplates>
    <LNodeType id=""LLN0_T"" lnClass=""LLN0""><DO name=""Mod"" type=""INC_T"" /></LNodeType>
    <LNodeType id=""GGIO_T"" lnClass=""GGIO""><DO name=""Ind1"" type=""SPS_T"" /><DO name=""Ind2"" type=""SPS_T"" /></LNodeType>
    <LNodeType id=""MMXU_T"" lnClass=""MMXU"" />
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
    Public Sub GooseControlBlockWithIedNameCopiesByBinarySerialization()
        Dim goose As New cGooseControlBlock With {.Name = "GCB1", .IEDName = New cIEDName With {.Value = "IED2"}}
        Dim stream As New MemoryStream()
        Dim formatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        formatter.Serialize(stream, goose)
        stream.Seek(0, SeekOrigin.Begin)
        Assert.Equal("IED2", DirectCast(formatter.Deserialize(stream), cGooseControlBlock).IEDName.Value)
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

    <Fact>
    Public Sub SchemaBankWithoutHeaderOpens()
        ' A plain zip without the bank header.
        Dim versionFolder As String = Path.Combine(m_Folder, "V1.7")
        Directory.CreateDirectory(versionFolder)
        File.WriteAllText(Path.Combine(versionFolder, cSchema.SCL_SCHEMA_FILE), "<schema/>")
        Dim bankFile As String = Path.Combine(m_Folder, cSchema.SCL_SCHEMA_BANK_FILE)
        Call New ICSharpCode.SharpZipLib.Zip.FastZip().CreateZip(bankFile, m_Folder, True, "\.xsd$")

        Using bank As New cSchema(bankFile)
            bank.OpenBank()
            Assert.Equal({"V1.7"}, bank.SchemaVersions)
        End Using
    End Sub

    Private Function OpenModel() As cSCL
        Dim sclFile As String = Path.Combine(m_Folder, "model.cid")
        File.WriteAllText(sclFile, MODEL_FILE)
        Return New cSCL(sclFile)
    End Function

    Private Shared Function GgioPath(ByVal doName As String, ByVal daName As String) As cPath
        Dim signal As New cPath With {.DOName = doName, .DAName = daName}
        signal.LD.Inst = "LD0"
        signal.LN.lnClass = "GGIO"
        signal.LN.Inst = "1"
        Return signal
    End Function

    <Fact>
    Public Sub ReadsOptionalPartsLeftOut()
        Dim scl As cSCL = OpenModel()

        Assert.Equal("GCB1", Assert.Single(scl.ExtractGooseControlBlocks("IED1", "AP1")).Name)
        Assert.Equal({"Ind1", "Ind2"}, scl.IEDSupportedExternalSignals("IED1", "AP1").Select(Function(s) s.ExtRef.InternalAddress))

        Dim limits As MeasurementsLimit() = scl.GetMeasurementsLimit("IED1", "AP1")
        Assert.Equal({"LD0\MMXU1\TotW", "LD0\MMXU1\TotVAr"}, limits.Select(Function(l) l.Name))
        Assert.Equal("40", limits(0).MaxLimit)
        Assert.Equal("-5", limits(1).MinLimit)
    End Sub

    <Fact>
    Public Sub UnknownPathsResolveToNothing()
        Dim scl As cSCL = OpenModel()

        Dim stVal As System.Xml.XPath.XPathNavigator = scl.GetDataTypeTemplate("IED1", "AP1", GgioPath("Ind1", "stVal"))
        Assert.Equal("stVal", stVal.GetAttribute("name", ""))
        Assert.Null(scl.GetDataTypeTemplate("IED1", "AP1", GgioPath("Ind1", "stVal.x")))
        Assert.Equal("", scl.GetDataElementType("IED1", GgioPath("Ind1", "x.stVal")))

        Dim missingLN As cPath = GgioPath("Ind1", "stVal")
        missingLN.LN.Inst = "9"
        Assert.Equal("", scl.Get_ObjectReference_description("IED1", "AP1", missingLN))
        Assert.Equal("", scl.Get_ObjectReference_value("IED1", "AP1", missingLN))
    End Sub

    <Fact>
    Public Sub DatasetSizeCountsOnlyDataOfTheFunctionalConstraint()
        ' GGIO1.ST: two DOs of 2 bytes each holding stVal (3) and q (5). Ind1.MX holds nothing.
        Assert.Equal(20, OpenModel().Calculate_approximate_dataset_size("IED1", "AP1", "LD0", "LLN0", "DS1"))
    End Sub
End Class
