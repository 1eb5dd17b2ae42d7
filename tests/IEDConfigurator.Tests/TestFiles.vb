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
