using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace SclMng.Tests
{
    public class SclMngCmdTests : IDisposable
    {
        private static readonly XNamespace Scl = "http://www.iec.ch/61850/2003/SCL";
        private static readonly string BinFolder = Path.GetDirectoryName(typeof(SclMngCmdTests).Assembly.Location);
        private static readonly string PluginsFolder = Path.Combine(BinFolder, "plugins");
        private readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        public void Dispose()
        {
            if (Directory.Exists(folder)) Directory.Delete(folder, true);
        }

        /// <summary>Runs SclMngCmd as the user does and returns its exit code and console output.</summary>
        private static int Run(out string output, params string[] args)
        {
            string exe = Path.Combine(BinFolder, "SclMngCmd.exe");
            string arguments = string.Join(" ", args.Select(a => "\"" + a + "\""));
            bool mono = Type.GetType("Mono.Runtime") != null;
            ProcessStartInfo start = new ProcessStartInfo(mono ? "mono" : exe, mono ? "\"" + exe + "\" " + arguments : arguments)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                WorkingDirectory = BinFolder
            };
            using (Process process = Process.Start(start))
            {
                output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                return process.ExitCode;
            }
        }

        [Fact]
        public void TrRunsTheChainAndRecordsItInTheIed()
        {
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied);
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(0, Run(out _, "tr", input, "-T", "ConfigVersionUpdt:1.0:Value=B,Attr_iedTypeDel", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));

            XDocument result = XDocument.Load(Path.Combine(outputFolder, "ied1.cid"));
            XElement ied = result.Root.Element(Scl + "IED");
            Assert.Equal("1.0B", (string)ied.Attribute("configVersion"));
            Assert.All(result.Descendants(Scl + "LNodeType"), lNodeType => Assert.Null(lNodeType.Attribute("iedType")));
            Assert.Equal("2.1:1.0:Value=B,1.201:1.0",
                ied.Elements(Scl + "Private").Single(p => (string)p.Attribute("type") == "ZallanexSclMngToolParam").Value);
        }

        [Fact]
        public void TrWritesTheFileWhenOnlyAnEarlierTransformationOfTheChainChangesIt()
        {
            // No LNodeType carries iedType, so Attr_iedTypeDel, the last of the chain, changes nothing.
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied.Replace(@" iedType=""P443""", ""));
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(0, Run(out _, "tr", input, "-T", "ConfigVersionUpdt:1.0:Value=B,Attr_iedTypeDel", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));

            Assert.Equal("1.0B", (string)XDocument.Load(Path.Combine(outputFolder, "ied1.cid")).Root.Element(Scl + "IED").Attribute("configVersion"));
        }

        [Fact]
        public void TrTemplateAddWritesTheAddressParametersTheFileLacks()
        {
            const string communication = @"  <Communication>
    <SubNetwork name=""NET1"" type=""8-MMS"">
      <ConnectedAP iedName=""IED1"" apName=""AP1""><Address><P type=""IP"">10.0.0.5</P></Address></ConnectedAP>
    </SubNetwork>
  </Communication>
";
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied.Replace("  <IED ", communication + "  <IED "));
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(0, Run(out _, "tr", input, "-T", "Px34xCBTemplateAdd", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));

            XElement address = XDocument.Load(Path.Combine(outputFolder, "ied1.cid")).Descendants(Scl + "ConnectedAP").Single().Element(Scl + "Address");
            Assert.Equal("0.0.0.0", (string)address.Elements(Scl + "P").Single(p => (string)p.Attribute("type") == "IP"));
            Assert.Equal("0.0.0.0", (string)address.Elements(Scl + "P").Single(p => (string)p.Attribute("type") == "IP-GATEWAY"));
        }

        [Fact]
        public void TrGosSubAddAddsTheDataObjectTypesItsLogicalNodeTypeUses()
        {
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied.Replace(@" version=""2007"" revision=""B""", ""));
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(0, Run(out _, "tr", input, "-T", "Px34xAddGosSub:1.0:LDeviceInst=LD0", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));

            XElement templates = XDocument.Load(Path.Combine(outputFolder, "ied1.cid")).Descendants(Scl + "DataTypeTemplates").Single();
            Assert.All(templates.Descendants(Scl + "DO"), d => Assert.Single(templates.Elements(Scl + "DOType"), t => (string)t.Attribute("id") == (string)d.Attribute("type")));
        }

        /// <summary><see cref="SclFiles.Ied"/> made by another maker (so Px34xDAIvalImport takes it), its GGIO listing the given configurable attributes.</summary>
        private static string ConfigurableIed(string list)
        {
            return SclFiles.Ied.Replace(@"manufacturer=""Zallanex""", @"manufacturer=""Other""").Replace(@"<LN lnClass=""GGIO"" inst=""1"" lnType=""GGIO_T"" prefix="""" />",
                @"<LN lnClass=""GGIO"" inst=""1"" lnType=""GGIO_T"" prefix=""""><Private type=""FennoZa-ConfigurableAttributes"">" + list + @"</Private><DOI name=""Ind1""><DAI name=""stVal"" /></DOI></LN>");
        }

        [Fact]
        public void TrValImportMarksTheDaisOfTheIedItAppliesToOnly()
        {
            // IED1 (Zallanex P443, range Px4x) is left out by Px34xDAIvalImport, IED2 is taken; both list Ind1.stVal.
            string scl = ConfigurableIed("Ind1.stVal");
            int start = scl.IndexOf("  <IED ");
            string ied2 = scl.Substring(start, scl.IndexOf("  <DataTypeTemplates>") - start);
            string ied1 = ied2.Replace(@"name=""IED1"" type=""P443"" manufacturer=""Other""", @"name=""IED1"" type=""P443"" manufacturer=""Zallanex""");
            string input = SclFiles.Write(folder, "station.scd", scl.Replace(ied2, ied1 + ied2.Replace(@"name=""IED1""", @"name=""IED2""")));
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(0, Run(out _, "tr", input, "-T", "Px34xDAIvalImport", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));

            XDocument result = XDocument.Load(Path.Combine(outputFolder, "station.scd"));
            Assert.Equal(new[] { null, "true" }, result.Descendants(Scl + "DAI").Select(dai => (string)dai.Attribute("valImport")));
        }

        [Fact]
        public void TrValImportLeavesTheDoiAloneWhenAListedDaiIsMissing()
        {
            // Ind1 holds no DAI q.
            string input = SclFiles.Write(folder, "ied1.cid", ConfigurableIed("Ind1.stVal,Ind1.q"));
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(0, Run(out _, "tr", input, "-T", "Px34xDAIvalImport", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));

            XElement doi = XDocument.Load(Path.Combine(outputFolder, "ied1.cid")).Descendants(Scl + "DOI").Single();
            Assert.Null(doi.Attribute("valImport"));
            Assert.Equal("true", (string)doi.Element(Scl + "DAI").Attribute("valImport"));
        }

        [Fact]
        public void TrLeavesAnEdition1IedWithoutMclVersionAlone()
        {
            // An edition 1 file (no SCL version) whose IED carries no FennoZa-MCLVersion private.
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied.Replace(@" version=""2007"" revision=""B""", ""));
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(0, Run(out _, "tr", input, "-T", "Px34xAp:1.1:SbusAp=NoRed", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));
        }

        [Fact]
        public void ABadCommandLineEndsWithFailure()
        {
            // "tr" without its input file
            Assert.Equal(1, Run(out _, "tr", "-p", PluginsFolder));
        }

        [Fact]
        public void TrRefusesAnUnknownTransformation()
        {
            string input = SclFiles.Write(folder, "ied1.cid", SclFiles.Ied);
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(1, Run(out _, "tr", input, "-T", "NoSuchTransformation", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));
            Assert.False(File.Exists(Path.Combine(outputFolder, "ied1.cid")));
        }

        [Fact]
        public void SchemaValidationRefusesABrokenFile()
        {
            // An IED without its name breaks the SCL schema of edition 2007B.
            string input = SclFiles.Write(folder, "broken.cid", SclFiles.Ied.Replace(@"<IED name=""IED1"" ", "<IED "));
            string outputFolder = Path.Combine(folder, "out");
            Directory.CreateDirectory(outputFolder);

            Assert.Equal(1, Run(out _, "tr", input, "-T", "ConfigVersionUpdt", "-o", outputFolder, "-r", folder, "-p", PluginsFolder));
            Assert.False(File.Exists(Path.Combine(outputFolder, "broken.cid")));
        }

        [Fact]
        public void PluginListsTheLoadedPlugins()
        {
            int rc = Run(out string output, "plugin", "-p", PluginsFolder);
            Assert.True(rc == 0, output);

            Assert.Contains("Schema Plugins:2:", output);
            Assert.Contains("2007:B:", output);
            Assert.Contains("Transformation Plugins:13:", output);
            Assert.Contains("34.1:1.1;Px34xAp:1.1", output);
        }
    }
}
