Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' A temp folder with the files a test needs: a device template (an ICD of one IED with its
''' unique ID and model number, a dataset, a GOOSE and a report control block), registered as the
''' configurator's template folder for the test's duration.
''' </summary>
Public Class TestFolder
    Implements IDisposable

    Private Const TemplateKey As String = "SOFTWARE\Zallanex Electric\IED Configurator\"

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Templates As String = Path.Combine(Folder, "templates")

    Public Const ICD As String =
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
    <Private type=""FennoZa-UniqueID"">P443TEST</Private>
    <Private type=""FennoZa-ModelNumber"">P443A1</Private>
    <Private type=""FennoZa-MCLVersion"">1.1</Private>
    <Private type=""FennoZa-SNTPServers"">2</Private>
    <Private type=""SNTP Poll Rate"">64</Private>
    <Private type=""SNTP External Server 1 IP Address"">127.0.0.1</Private>
    <Private type=""SNTP External Server 2 IP Address"">0.0.0.0</Private>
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

    ''' <summary>The template as the edition 2 configured file of IED1.</summary>
    Public Shared ReadOnly Property CID As String
        Get
            Return ICD.Replace("<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">", "<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"" version=""2007"" revision=""B"">").Replace("TEMPLATE", "IED1")
        End Get
    End Property

    ''' <summary>
    ''' IED1's file with inputs and outputs on every page: a configurable control object, a GOOSE
    ''' subscription of each kind (binary, a control's uniqueness, analogue) on its own GGIO, as the
    ''' IED's private entries list them, a sampled value channel of a merging unit (the process bus
    ''' supported) and report control blocks that may be configured.
    ''' </summary>
    Public Shared ReadOnly Property CIDWithInputs As String
        Get
            Return CID.Replace("<GOOSE max=""8"" />", "<GOOSE max=""8"" /><ReportSettings />").
                Replace("<Private type=""FennoZa-MCLVersion"">1.1</Private>", "<Private type=""FennoZa-MCLVersion"">1.1</Private><Private type=""FennoZa-PBSupported"">true</Private>").
                Replace("<GSEControl ", SampledValues & "<GSEControl ").
                Replace("<DO name=""Ind1"" type=""SPS_T"" /></LNodeType>", "<DO name=""Ind1"" type=""SPS_T"" /><DO name=""SPCSO1"" type=""SPC_T"" /></LNodeType>").
                Replace("<LN lnClass=""GGIO"" inst=""1"" lnType=""GGIO_T"" prefix="""" />", Inputs).
                Replace("</DataTypeTemplates>", InputTypes)
        End Get
    End Property

    Private Const SampledValues As String =
"<Inputs>
              <Private type=""MU1"">01-0C-CD-04-00-01:4000:1:MU01SV</Private>
              <ExtRef iedName=""MU1"" ldInst=""LD0"" lnClass=""TCTR"" lnInst=""1"" doName=""AmpSv"" daName=""instMag.i"" serviceType=""SMV"" intAddr=""IA:1:1:1:1:0:0:0:0:0:0:1"" />
            </Inputs>
            "

    Private Const Inputs As String =
"<LN lnClass=""GGIO"" inst=""1"" lnType=""GGIO_T"" prefix="""">
            <Private type=""FennoZa-ConfigurableAttributes"">SPCSO1.ctlModel,</Private>
            <DOI name=""SPCSO1""><DAI name=""ctlModel""><Val>direct-with-normal-security</Val></DAI></DOI>
          </LN>
          <LN lnClass=""GGIO"" inst=""2"" lnType=""GGIO_IN"" prefix="""">
            <Private type=""FennoZa-BindableType"">VI</Private>
            <Private type=""VIP-Name"">Ind1,</Private>
            <Private type=""VIP-MAC"">01-0C-CD-01-00-22,</Private>
            <Private type=""VIP-AppID"">0022,</Private>
            <Private type=""VIP-ConfRev"">5,</Private>
            <Private type=""VIP-DataIdx"">1,</Private>
            <Private type=""VIP-DefVal"">0,</Private>
            <Private type=""VIP-DataTyp"">1,</Private>
            <Private type=""VIP-QtyIdxEnabled"">0,</Private>
            <Private type=""VIP-QtyIdx"">0,</Private>
            <Private type=""VIP-Exp"">0,</Private>
            <Private type=""VIP-TargetVal"">0,</Private>
            <Private type=""VIP-QtyBit"">0,</Private>
            <Inputs><ExtRef iedName=""IED2"" ldInst=""LD0"" lnClass=""GGIO"" lnInst=""1"" doName=""Ind1"" daName=""stVal"" intAddr=""Ind1"" /></Inputs>
          </LN>
          <LN lnClass=""GGIO"" inst=""3"" lnType=""GGIO_IN"" prefix="""">
            <Private type=""FennoZa-BindableType"">OrdRun</Private>
            <Private type=""OrdRun-Name"">Ind1,</Private>
            <Private type=""OrdRun-MAC"">01-0C-CD-01-00-33,</Private>
            <Private type=""OrdRun-AppID"">0033,</Private>
            <Private type=""OrdRun-ConfRev"">7,</Private>
            <Private type=""OrdRun-DataIdx"">2,</Private>
            <Private type=""OrdRun-ElmntIdx"">1,</Private>
            <Private type=""OrdRun-DefVal"">0,</Private>
            <Inputs><ExtRef iedName=""IED3"" ldInst=""LD0"" lnClass=""GGIO"" lnInst=""1"" doName=""Ind1"" daName=""stVal"" intAddr=""Ind1"" /></Inputs>
          </LN>
          <LN lnClass=""GGIO"" inst=""4"" lnType=""GGIO_AN"" prefix="""">
            <Private type=""FennoZa-BindableType"">ANI</Private>
            <Private type=""AnIP-Name"">AnIn1,</Private>
            <Private type=""AnIP-MAC"">01-0C-CD-01-00-44,</Private>
            <Private type=""AnIP-AppID"">0044,</Private>
            <Private type=""AnIP-ConfRev"">9,</Private>
            <Private type=""AnIP-DataIdx"">3,</Private>
            <Private type=""AnIP-ElmntIdx"">1,</Private>
            <Inputs><ExtRef iedName=""IED4"" ldInst=""LD0"" lnClass=""MMXU"" lnInst=""1"" doName=""PhV"" daName=""mag.f"" intAddr=""AnIn1"" /></Inputs>
          </LN>"

    Private Const InputTypes As String =
"<LNodeType id=""GGIO_IN"" lnClass=""GGIO""><DO name=""Ind1"" type=""SPS_T"" /></LNodeType>
    <LNodeType id=""GGIO_AN"" lnClass=""GGIO""><DO name=""AnIn1"" type=""MV_T"" /></LNodeType>
    <DOType id=""SPC_T"" cdc=""SPC""><DA name=""stVal"" bType=""BOOLEAN"" fc=""ST"" /><DA name=""ctlVal"" bType=""BOOLEAN"" fc=""CO"" /><DA name=""ctlModel"" bType=""Enum"" type=""ctlModelKind"" fc=""CF"" /></DOType>
    <DOType id=""MV_T"" cdc=""MV""><DA name=""mag"" bType=""Struct"" type=""AV_T"" fc=""MX"" /></DOType>
    <DAType id=""AV_T""><BDA name=""f"" bType=""FLOAT32"" /></DAType>
    <EnumType id=""ctlModelKind""><EnumVal ord=""0"">status-only</EnumVal><EnumVal ord=""1"">direct-with-normal-security</EnumVal></EnumType>
  </DataTypeTemplates>"

    Public Sub New()
        Directory.CreateDirectory(Templates)
        File.WriteAllText(Path.Combine(Templates, "P443.icd"), ICD)
        Using key As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(TemplateKey)
            key.SetValue("Data Path", Templates)
            key.SetValue("Data Path Ed-2", Templates)
        End Using
    End Sub

    Public Function Write(name As String, content As String) As String
        Dim file As String = Path.Combine(Folder, name)
        System.IO.File.WriteAllText(file, content)
        Return file
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey(TemplateKey, True)
            key.DeleteValue("Data Path", False)
            key.DeleteValue("Data Path Ed-2", False)
        End Using
        Directory.Delete(Folder, True)
    End Sub
End Class
