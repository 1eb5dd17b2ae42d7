using System;
using System.IO;
using MCLLib;
using Microsoft.Win32;
using SCLLib;
using Studio.Data.Driver.Iec61850;
using Studio.Iec61850Bridge.Interface;
using Xunit;

namespace Bridge.Tests
{
    /// <summary>
    /// The bridge's SCL job: the IEC 61850 driver loads the bridge by reflection and takes its SCL
    /// wrapper, which loads an SCL file and makes an MCL and a CID for its IED.
    /// </summary>
    public class SclWrapperTests : IDisposable
    {
        private const string Icd = @"<?xml version=""1.0"" encoding=""utf-8""?>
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
</SCL>";

        private readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        private const string ConfiguratorKey = @"SOFTWARE\Zallanex Electric\IED Configurator";

        public SclWrapperTests()
        {
            Directory.CreateDirectory(folder);
        }

        public void Dispose()
        {
            Registry.LocalMachine.DeleteSubKey(ConfiguratorKey, false);
            Directory.Delete(folder, true);
        }

        /// <summary>The bridge's SCL wrapper as the driver loads it, with the paths the installer sets.</summary>
        private ISclWrapper LoadBridge()
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ConfiguratorKey))
            {
                key.SetValue("Data Path", folder);
                key.SetValue("Data Path Ed-2", folder);
                key.SetValue("Path", folder);
            }
            Assert.Equal(0, AIec61850Dll.SetDataModelsPath());
            return AIec61850Dll.SclWrapper;
        }

        private string Write(string name, string content)
        {
            string file = Path.Combine(folder, name);
            File.WriteAllText(file, content);
            return file;
        }

        [Fact]
        public void CreatesAnMclForTheIedOfAnSclFile()
        {
            string icd = Write("p443.icd", Icd);
            ISclWrapper wrapper = LoadBridge();
            int id = 0;
            Assert.True(wrapper.LoadSclFile(icd, ref id));
            Assert.Equal(1, wrapper.GetIedCount(id));
            ISclIed ied = wrapper.GetIed(id, 0);
            Assert.Equal("TEMPLATE", ied.Name);

            string mcl = Path.Combine(folder, "feeder.mcl");
            Assert.True(wrapper.CreateMclFileForIed(id, ied, mcl));

            cMCB codec = new cMCB() { ShowMessages = false };
            cMCLData decoded = new cMCLData();
            cIEDIdentification decodedIed = new cIEDIdentification();
            Assert.True(codec.DecodeMCLFromMCB(mcl, ref decoded, ref decodedIed), codec.ErrorMessage);
            Assert.Equal("TEMPLATE", decoded.IEDDetails.IEDName);
            Assert.Equal("192.168.1.10", decoded.CommunicationsConfig.Addresses.IPAddress);
            wrapper.CloseSclFile(id);
        }

        [Fact]
        public void CreatesACidForTheIedOfAnEdition2SclFile()
        {
            string icd = Write("p443ed2.icd", Icd.Replace(@"<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">", @"<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"" version=""2007"" revision=""B"">"));
            ISclWrapper wrapper = LoadBridge();
            int id = 0;
            Assert.True(wrapper.LoadSclFile(icd, ref id));
            ISclIed ied = wrapper.GetIed(id, 0);

            string cid = Path.Combine(folder, "feeder.cid");
            Assert.True(wrapper.CreateCidFileForIed(id, ied, cid, icd));

            cIEDIdentification made = Assert.Single(new cSCL(cid).GenerateIEDSummary());
            Assert.Equal("TEMPLATE", made.IEDName);
            wrapper.CloseSclFile(id);
        }
    }
}
