using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Spreadsheet;
using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.SettingFiles;
using Xunit;

namespace Lorvenia.Tests
{
    /// <summary>
    /// Setting conversion through the engine: an input file, a P3/P5 default file and a conversion
    /// template give the output setting file and its .xlsx report.
    /// </summary>
    public class ConverterTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "lorvenia-" + Path.GetRandomFileName());

        public ConverterTests()
        {
            Directory.CreateDirectory(dir);
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        private string Write(string name, string text)
        {
            string path = Path.Combine(dir, name);
            File.WriteAllText(path, text, new UTF8Encoding(false));
            return path;
        }

        internal static string Template(string inputModel, string outputModel, string sourceId, string divisor, string condition = null) =>
$@"<?xml version=""1.0"" encoding=""utf-8""?>
<template xmlns=""http://www.zallanex-electric.com/LORVENIA/SettingConverter/ConversionTemplate"" schemaVersion=""1.5"">
  <configuration>
    <version>1.0</version><date>2021-11-01</date><description>test</description>
    <input><devices><device><model>{inputModel}</model></device></devices></input>
    <output><devices><device><model>{outputModel}</model></device></devices></output>
  </configuration>
  <settings>
    <setting>
      <id>output/Protection/I&gt;/I&gt;/@Value</id>
      <rules>
        <rule>
          <type>strict</type>
          <condition>{condition ?? $"<exists><var>{sourceId}</var></exists>"}</condition>
          <result><divide><var>{sourceId}</var><val><value>{divisor}</value></val></divide></result>
        </rule>
      </rules>
    </setting>
  </settings>
</template>";

        private static string Vf2(string orderCodeLines) =>
            "*** VAMPSET DOCUMENT ***\n[Device]\n" + orderCodeLines +
            "[Protection/I>]\nI>/@Range=RANGE 0.05 5.00 0.01\nI>/@Unit=xIn\nI>/@Value=1.00\n";

        private static string Messages(IErrorCollection errors) => string.Join(Environment.NewLine, errors.Errors.Select(x => x.Message));

        private static void Convert(string input, string defaultFile, string template, string output, string report)
        {
            Assert.True(TryConvert(input, defaultFile, template, output, report, out string messages), messages);
        }

        private static bool TryConvert(string input, string defaultFile, string template, string output, string report, out string messages)
        {
            var converter = new Converter();
            bool result = converter.LoadInputFile(input) && converter.LoadDefaultFile(defaultFile)
                && converter.LoadConversionTemplate(template) && converter.Convert(output, report);
            messages = Messages(converter);
            return result;
        }

        private string LegacyRpg() => Write("in.rpg", "[IDENTIFICATIONAPPLICATION]\nTYPEAPPLI=1\n[PROTECTION]\nI_SET=150\n");

        private string P3Default() => Write("default.vf2", Vf2("OrderCode/@Value=P3U30-AAAA\nPrgVersion/@Value=30.106\nApplOption/@Value=0\n"));

        private static string ReportText(string path)
        {
            using (var document = SpreadsheetDocument.Open(path, false))
            {
                return string.Join("|", document.WorkbookPart.WorksheetParts.SelectMany(x => x.Worksheet.Descendants<Cell>()).Select(x => x.InnerText));
            }
        }

        [Fact]
        public void LegacyRpgFileIsConvertedToP3Vf2WithReport()
        {
            string template = Write("template.xml", Template("S20", "P3U30*", "input/PROTECTION/I_SET/@Value", "100"));
            string output = Path.Combine(dir, "out.vf2");

            Convert(LegacyRpg(), P3Default(), template, output, Path.Combine(dir, "out.txt"));

            Assert.Contains("I>/@Value=1.50", File.ReadAllLines(output));
            string report = ReportText(Path.Combine(dir, "out.diagnostics.xlsx"));
            Assert.Contains("output/Protection/I>/I>/@Value|Conversion status converted setting.", report);
            Assert.Contains("|Succeeded|", report);
            Assert.True(File.Exists(Path.Combine(dir, "out.xlsx")));
        }

        [Fact]
        public void RuleWhoseConditionFailsKeepsTheDefaultValue()
        {
            string condition = "<greater><var>input/PROTECTION/I_SET/@Value</var><val><value>1000</value></val></greater>";
            string template = Write("template.xml", Template("S20", "P3U30*", "input/PROTECTION/I_SET/@Value", "100", condition));
            string output = Path.Combine(dir, "out.vf2");

            Convert(LegacyRpg(), P3Default(), template, output, Path.Combine(dir, "out.txt"));

            Assert.Contains("I>/@Value=1.00", File.ReadAllLines(output));
        }

        [Fact]
        public void TemplateForAnotherDeviceIsRefused()
        {
            string template = Write("template.xml", Template("S20", "P5*", "input/PROTECTION/I_SET/@Value", "100"));
            string output = Path.Combine(dir, "out.vf2");

            Assert.False(TryConvert(LegacyRpg(), P3Default(), template, output, Path.Combine(dir, "out.txt"), out string messages));
            Assert.Contains("Conversion template is not compatible with the P3/P5 setting file", messages);
            Assert.False(File.Exists(output));
        }

        [Fact]
        public void P20ModbusXmlIsConvertedToP5Epz()
        {
            string input = Write("in.xml", "<Root><Device><Protocol>MODBUS</Protocol><ModelNumber>P127</ModelNumber></Device><Settings>" +
                "<Group Name=\"Protection\"><Parameter Name=\"I&gt;\" Type=\"text\"><Column>0200</Column><Value>250</Value></Parameter></Group>" +
                "</Settings></Root>");
            string defaultFile = Path.Combine(dir, "default.epz");
            using (var stream = new GZipStream(File.Create(defaultFile), CompressionMode.Compress))
            {
                byte[] text = Encoding.UTF8.GetBytes(Vf2("FlashOrderCode/@Value=P5F30-AAAA\nPrgVersion/@Value=4\nBuildVersion/@Value=2\nApplOption/@Value=0\n"));
                stream.Write(text, 0, text.Length);
            }
            string template = Write("template.xml", Template("P127", "P5F30*", "input/0200/@Value", "200"));
            string output = Path.Combine(dir, "out.epz");

            Convert(input, defaultFile, template, output, Path.Combine(dir, "out.txt"));

            // The archive: "EPC", version, reserved bytes, data length, gzip data, SHA-256.
            byte[] archive = File.ReadAllBytes(output);
            Assert.Equal("EPC", Encoding.ASCII.GetString(archive, 0, 3));
            long length = BitConverter.ToInt64(archive, 10);
            using (var reader = new StreamReader(new GZipStream(new MemoryStream(archive, 18, (int)length), CompressionMode.Decompress)))
            {
                Assert.Contains("I>/@Value=1.25", reader.ReadToEnd());
            }
            Assert.True(File.Exists(Path.Combine(dir, "out.xlsx")));
        }

        private static string TemplateWithMatrices(string matrices) =>
$@"<?xml version=""1.0"" encoding=""utf-8""?>
<template xmlns=""http://www.zallanex-electric.com/LORVENIA/SettingConverter/ConversionTemplate"" schemaVersion=""1.5"">
  <configuration>
    <version>1.0</version><date>2021-11-01</date><description>test</description>
    <input><devices><device><model>S20</model></device></devices></input>
    <output><devices><device><model>P3U30*</model></device></devices></output>
  </configuration>
  <matrices>{matrices}</matrices>
</template>";

        [Fact]
        public void SingleRuleMatrixSubsetIsKeptOnSave()
        {
            string matrix =
                "<matrix><id>output/Matrix/Outputs</id><fullName>Outputs</fullName><rules><ruleHitPolicy>multi</ruleHitPolicy>" +
                "<rule><description>first</description><type>strict</type><condition><exists><var>input/PROTECTION/I_SET/@Value</var></exists></condition>" +
                "<connection><input>I&gt;</input><output>T1</output><type>connected</type></connection></rule>" +
                "</rules></matrix>";
            string path = Write("template.xml", TemplateWithMatrices(matrix));
            var manager = new SettingFileManager();
            Assert.True(manager.LoadConversionTemplate(path), string.Join("\n", manager.Errors.Select(x => x.Message)));
            Assert.Single(manager.ConversionTemplate.MatrixRuleSets.Single().RuleSubsets);

            string saved = Path.Combine(dir, "saved.xml");
            Assert.True(manager.ConversionTemplate.Save(saved));
            var reloaded = new SettingFileManager();
            Assert.True(reloaded.LoadConversionTemplate(saved), string.Join("\n", reloaded.Errors.Select(x => x.Message)));

            var subset = reloaded.ConversionTemplate.MatrixRuleSets.Single().RuleSubsets.Single();
            Assert.Equal("first", subset.Description);
            Assert.Equal("T1", subset.Rules.Single().Connection.Output);
        }

        [Fact]
        public void P20SelectionTableKeepsTheItemsAfterAGap()
        {
            string input = Write("in.xml", "<Root><Device><Protocol>MODBUS</Protocol><ModelNumber>P127</ModelNumber></Device><Settings>" +
                "<Group Name=\"Protection\"><Parameter Name=\"Mode\" Type=\"selectionTable\"><Column>0300</Column><Value>2</Value>" +
                "<Item Index=\"0\" Name=\"Off\"/><Item Index=\"2\" Name=\"On\"/><Item Index=\"3\" Name=\"Test\"/></Parameter></Group>" +
                "</Settings></Root>");
            var manager = new SettingFileManager();
            Assert.True(manager.LoadInputFile(input), string.Join("\n", manager.Errors.Select(x => x.Message)));

            var items = (SettingVectorProperty)manager.GetSetting(ItemId.ParseSettingIdentifier("input/0300/@Value")).GetProperty("ValueItems");
            Assert.Equal(new[] { "Off", "", "On", "Test" }, items.Values);
        }
    }
}
