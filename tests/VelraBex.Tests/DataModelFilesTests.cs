using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Xml;
using DataModel;
using DataModel.iec61850;
using VelraBex.Common.Common.Utils;
using Xunit;

namespace VelraBex.Tests
{
    public class DataModelFilesTests
    {
        private const string Cid = @"<?xml version=""1.0"" encoding=""utf-8""?>
<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">
  <IED name=""Relay1"" manufacturer=""Maker"" configVersion=""2.1"">
    <AccessPoint name=""S1""><Server><LDevice inst=""Relay"">
      <LN0 lnClass=""LLN0"" inst="""" lnType=""LLN0_1"">
        <DataSet name=""DS1"">
          <FCDA ldInst=""Relay"" lnClass=""PTOC"" lnInst=""1"" doName=""Op"" fc=""ST"" />
        </DataSet>
      </LN0>
      <LN prefix="""" lnClass=""PTOC"" inst=""1"" lnType=""PTOC_1"" desc=""Overcurrent"">
        <DOI name=""Op"" desc=""Operate"" />
      </LN>
    </LDevice></Server></AccessPoint>
  </IED>
  <DataTypeTemplates>
    <LNodeType id=""LLN0_1"" lnClass=""LLN0"" />
    <LNodeType id=""PTOC_1"" lnClass=""PTOC"">
      <DO name=""Op"" type=""ACT_1"" />
    </LNodeType>
    <DOType id=""ACT_1"" cdc=""ACT"">
      <DA name=""general"" bType=""BOOLEAN"" fc=""ST"" />
    </DOType>
  </DataTypeTemplates>
</SCL>";

        [Fact]
        public void SclFileReadsLogicalNodeAndDataset()
        {
            var doc = new XmlDocument();
            doc.LoadXml(Cid);
            var scl = new SCLFile();

            Assert.True(scl.ReadDataTypeTemplates(doc));
            var ln = scl.ReadLN(doc, "PTOC1");
            var dataset = scl.ReadDataset(doc, "DS1");

            Assert.Equal("Overcurrent", ln.Desc);
            Assert.NotNull(ln.TypeObj);
            Assert.Equal("Op", ln.DoIs.Single().Name);
            Assert.Equal("Op", dataset.Entries.Single().DoName);
            Assert.Null(scl.ReadLN(doc, "PTOC2"));
        }

        [Fact]
        public void FirmwareFilesAreListedWithTheirVersion()
        {
            var folder = TestSetup.TempFolder();
            File.WriteAllLines(Path.Combine(folder, "p3u_10_5.vfm"), new[] { "PARAMETER:PrgVersion", "Value: 10.5", "PARAMETER:DeviceType", "Value: P3U30" });
            Directory.CreateDirectory(Path.Combine(folder, "old"));
            File.WriteAllLines(Path.Combine(folder, "old", "p3u_9_1.vfm"), new[] { "PARAMETER:DeviceType", "Value: P3U30", "PARAMETER:PrgVersion", "Value: 9.1" });
            File.WriteAllLines(Path.Combine(folder, "broken.vfm"), new[] { "PARAMETER:PrgVersion", "Value: 11.0" });

            var files = VFMFile.GetFiles(folder).OrderBy(f => f.Name).ToList();

            Assert.Equal(new[] { "p3u_10_5.vfm", "p3u_9_1.vfm" }, files.Select(f => f.Name));
            Assert.Equal(new[] { "10.5", "9.1" }, files.Select(f => f.PrgVersion));
            Assert.All(files, f => Assert.Equal("P3U30", f.DeviceType));
        }

        [Fact]
        public void ArchiveEntryWithAQuestionMarkInAFolderIsExtracted()
        {
            var folder = TestSetup.TempFolder();
            var archive = Path.Combine(folder, "config.zip");
            using (var zip = ZipFile.Open(archive, ZipArchiveMode.Create))
            using (var writer = new StreamWriter(zip.CreateEntry("AdvancedLogic/Main?.st").Open()))
            {
                writer.Write("PROGRAM Main");
            }

            var output = Path.Combine(folder, "out");
            ZipHelper.DecompressFile(archive, output);

            Assert.Equal("PROGRAM Main", File.ReadAllText(Path.Combine(output, "AdvancedLogic", "Main.st1")));
        }
    }
}
