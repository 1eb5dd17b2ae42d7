Imports System.IO
Imports System.Xml
Imports MCLLib
Imports SCL_Exporter.SCL_Exporter.SCL_Processor1_7
Imports Xunit

''' <summary>
''' SCL_Exporter.exe as the IED configurator starts it: an MCL and its ICD template on the command
''' line, the SCL file written with the MCL's settings.
''' </summary>
Public Class ExporterTests
    Implements IDisposable

    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly m_Temp As String = Path.Combine(m_Folder, "temp")

    Private Const ICD As String =
"<?xml version=""1.0"" encoding=""utf-8""?>
<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">
  <Header id=""Test"" version=""1"" revision=""A"" />
  <Communication>
    <SubNetwork name=""SubNet1"" type=""8-MMS"">
      <ConnectedAP iedName=""TEMPLATE"" apName=""AP1"">
        <Address>
          <P type=""IP"">192.168.1.10</P>
          <P type=""IP-SUBNET"">255.255.255.0</P>
          <P type=""IP-GATEWAY"">192.168.1.1</P>
        </Address>
        <GSE ldInst=""LD0"" cbName=""GCB1"">
          <Address>
            <P type=""MAC-Address"">01-0C-CD-01-00-01</P>
            <P type=""APPID"">0001</P>
            <P type=""VLAN-ID"">000</P>
            <P type=""VLAN-PRIORITY"">4</P>
          </Address>
          <MinTime unit=""s"" multiplier=""m"">10</MinTime>
          <MaxTime unit=""s"" multiplier=""m"">1000</MaxTime>
        </GSE>
      </ConnectedAP>
    </SubNetwork>
  </Communication>
  <IED name=""TEMPLATE"" type=""P443"" manufacturer=""Zallanex"" configVersion=""1.0"" desc=""Feeder"">
    <Private type=""FennoZa-MCLVersion"">1.1</Private>
    <Private type=""SNTP Poll Rate"">64</Private>
    <Private type=""SNTP External Server 1 IP Address"">127.0.0.1</Private>
    <Services>
      <GOOSE max=""8"" />
    </Services>
    <AccessPoint name=""AP1"">
      <Server>
        <Authentication />
        <LDevice inst=""LD0"">
          <LN0 lnClass=""LLN0"" inst="""" lnType=""LLN0_T"">
            <DataSet name=""DS1"">
              <FCDA ldInst=""LD0"" prefix="""" lnClass=""GGIO"" lnInst=""1"" doName=""Ind1"" daName=""stVal"" fc=""ST"" />
            </DataSet>
            <ReportControl name=""RCB1"" datSet=""DS1"" rptID=""R1"" confRev=""1"" buffered=""true"">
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
    <DOType id=""SPS_T"" cdc=""SPS""><DA name=""stVal"" bType=""BOOLEAN"" fc=""ST"" /></DOType>
  </DataTypeTemplates>
</SCL>"

    Public Sub New()
        Directory.CreateDirectory(m_Temp)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Folder, True)
    End Sub

    ''' <summary>The ICD and an MCL made from it, with the IED renamed and given another address.</summary>
    Private Function Write_inputs(ByRef IcdFile As String) As String
        IcdFile = Path.Combine(m_Folder, "p443.icd")
        File.WriteAllText(IcdFile, ICD)
        Dim ied As SCLLib.cIEDIdentification = New SCLLib.cSCL(IcdFile).GenerateIEDSummary()(0)
        Dim model As cMCLData = New cMCL(IcdFile).GenerateMCLFromSCL(ied)
        model.IEDDetails.IEDName = "FEEDER1"
        model.CommunicationsConfig.Addresses.IPAddress = "10.0.0.7"

        Dim mcl As String = Path.Combine(m_Folder, "feeder1.mcl")
        Dim codec As New cMCB() With {.ShowMessages = False}
        Assert.True(codec.EncodeMCLToMCB(model, ied, mcl), codec.ErrorMessage)
        Return mcl
    End Function

    ''' <summary>
    ''' Runs the exporter (through Mono where the tests run on it) with the test's own temporary
    ''' folder, and waits for it to end.
    ''' </summary>
    Private Sub Run_exporter(ParamArray Args() As String)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SCL_Exporter.exe")
        Dim arguments As String = String.Join(" ", Args.Select(Function(a) """" & a & """"))
        Dim start As New ProcessStartInfo(exe, arguments) With {.UseShellExecute = False}
        If Type.GetType("Mono.Runtime") IsNot Nothing Then start = New ProcessStartInfo("mono", """" & exe & """ " & arguments) With {.UseShellExecute = False}
        For Each name As String In {"TMPDIR", "TMP", "TEMP"}
            start.EnvironmentVariables(name) = m_Temp
        Next
        Using p As Process = Process.Start(start)
            Assert.True(p.WaitForExit(60000), "SCL_Exporter.exe did not end")
        End Using
    End Sub

    Private Shared Function Read_scl(SclFile As String) As XmlDocument
        Assert.True(File.Exists(SclFile), "no SCL file written")
        Dim doc As New XmlDocument()
        doc.Load(SclFile)
        Return doc
    End Function

    Private Shared Function Ns(Doc As XmlDocument) As XmlNamespaceManager
        Dim m As New XmlNamespaceManager(Doc.NameTable)
        m.AddNamespace("s", "http://www.iec.ch/61850/2003/SCL")
        Return m
    End Function

    <Fact>
    Public Sub CommandLineWritesTheSclFromTheMclAndTheIcd()
        Dim icdFile As String = Nothing
        Dim mcl As String = Write_inputs(icdFile)
        Dim scl As String = Path.Combine(m_Folder, "feeder1.scd")

        Run_exporter("-MCL:" & mcl, "-ICD:" & icdFile, "-SCL:" & scl)

        Dim doc As XmlDocument = Read_scl(scl)
        Dim m = Ns(doc)
        Assert.Equal("FEEDER1", doc.SelectSingleNode("/s:SCL/s:IED/@name", m).Value)
        Assert.Equal("FEEDER1", doc.SelectSingleNode("//s:ConnectedAP/@iedName", m).Value)
        Assert.Equal("10.0.0.7", doc.SelectSingleNode("//s:ConnectedAP/s:Address/s:P[@type='IP']", m).InnerText)
    End Sub

    ''' <summary>The log of a run that logged no warning is deleted at its end.</summary>
    <Fact>
    Public Sub RunWithoutWarningsLeavesNoLogFile()
        Dim icdFile As String = Nothing
        Dim mcl As String = Write_inputs(icdFile)
        Dim scl As String = Path.Combine(m_Folder, "feeder1.scd")

        Run_exporter("-MCL:" & mcl, "-ICD:" & icdFile, "-SCL:" & scl, "-HIDE")

        Assert.True(File.Exists(scl), "no SCL file written")
        Assert.Empty(Directory.GetFiles(m_Temp))
    End Sub

    ''' <summary>
    ''' -HIDE keeps the status window hidden; the export still runs to its end. The client LNs of
    ''' the report control blocks come from the SCL file given with -SCL_CLIENT_LNS:.
    ''' </summary>
    <Fact>
    Public Sub HiddenRunTakesTheReportClientsFromTheClientLnFile()
        Dim icdFile As String = Nothing
        Dim mcl As String = Write_inputs(icdFile)
        Dim clients As String = Path.Combine(m_Folder, "station.scd")
        File.WriteAllText(clients, ICD.Replace("""TEMPLATE""", """FEEDER1""").Replace(
            "<RptEnabled max=""2"" />",
            "<RptEnabled max=""2""><ClientLN iedName=""HMI"" ldInst=""LD0"" lnClass=""IHMI"" lnInst=""1"" /></RptEnabled>"))
        Dim scl As String = Path.Combine(m_Folder, "feeder1.scd")

        Run_exporter("-MCL:" & mcl, "-ICD:" & icdFile, "-SCL:" & scl, "-SCL_CLIENT_LNS:" & clients, "-HIDE")

        Dim doc As XmlDocument = Read_scl(scl)
        Dim client As XmlNode = doc.SelectSingleNode("//s:ReportControl[@name='RCB1']/s:RptEnabled/s:ClientLN", Ns(doc))
        Assert.NotNull(client)
        Assert.Equal("IHMI", client.Attributes("lnClass").Value)
    End Sub

    ''' <summary>-SCHEMA:V1.4 writes the file through the schema 1.4 classes.</summary>
    <Fact>
    Public Sub Schema14WritesTheScl()
        Dim icdFile As String = Nothing
        Dim mcl As String = Write_inputs(icdFile)
        Dim scl As String = Path.Combine(m_Folder, "feeder1.scd")

        Run_exporter("-MCL:" & mcl, "-ICD:" & icdFile, "-SCL:" & scl, "-SCHEMA:V1.4", "-HIDE")

        Dim doc As XmlDocument = Read_scl(scl)
        Assert.Equal("FEEDER1", doc.SelectSingleNode("/s:SCL/s:IED/@name", Ns(doc)).Value)
    End Sub

    ''' <summary>
    ''' Renaming the IED swaps only the leading old name of a reference, and in an association only
    ''' that very name.
    ''' </summary>
    <Fact>
    Public Sub RenamingTheIedLeavesOtherNamesAlone()
        Dim server As New tServer With {
            .Associations = {New tAssociation With {.IEDName = "IED10"}},
            .LogicalDevices = {New tLDevice With {.Instance = "IED1_LD_IED1", .LN0 = New LN0()}}}
        Dim ied As New tIED With {.Name = "IED1",
            .AccessPoints = {New tAccessPoint With {.Items = {server}}}}

        IED_Helper.Rename_device(ied, "FEEDER1")

        Assert.Equal("FEEDER1_LD_IED1", server.LogicalDevices(0).Instance)
        Assert.Equal("IED10", server.Associations(0).IEDName)
    End Sub

    ''' <summary>A report control read without its optional rptID is passed over by the rename.</summary>
    <Fact>
    Public Sub RenamingTheIedPassesOverAReportControlWithoutId()
        Dim server As New tServer With {
            .LogicalDevices = {New tLDevice With {.Instance = "IED1LD", .LN0 = New LN0 With {.ReportControls = {New tReportControl()}}}}}
        Dim ied As New tIED With {.Name = "IED1",
            .AccessPoints = {New tAccessPoint With {.Items = {server}}}}

        IED_Helper.Rename_device(ied, "FEEDER1")

        Assert.Equal("FEEDER1LD", server.LogicalDevices(0).Instance)
    End Sub
End Class
