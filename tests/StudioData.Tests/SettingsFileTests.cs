using System.Collections.ObjectModel;
using System.IO;
using System.Text;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Xunit;

namespace StudioData.Tests
{
    public class SettingsFileTests
    {
        // A settings file as a driver hands it to the settings code: groups of settings in memory.
        private class Setting : ASettingElement, ISetting
        {
            public Setting(int id, string name, ISetting.tagDataType type, string value, string unit = "")
            {
                GenericId = id; Name = name; Type = type; Value = value; Unit = unit;
                MinValue = MaxValue = StepSize = string.Empty;
                Shown = true;
            }
            public bool Shown;
            public override bool IsGroup => false;
            public override bool Visible => Shown;
            public override bool Enabled => true;
            public void ResetInitialValue() { }
            public string DefaultValue { get; set; }
            public bool EnabledFPC => true;
            public string GUID => GenericId.ToString();
            public string InitialValue => Value;
            public ReadOnlyCollection<string> IndexStrings => null;
            public string MaxValue { get; set; }
            public string MinValue { get; set; }
            public bool Modified => false;
            public string StepSize { get; set; }
            public string Unit { get; set; }
            public bool CapeExportable => true;
            public string CapeType => "Setting";
            public string Value { get; set; }
            public string ValuePresentation => Value;
            public ReadOnlyCollection<ISetting> DependentSettings => null;
            public ISetting.tagDataType Type { get; }
            public int Row { get; set; }
            public int Column { get; set; }
        }

        private class Group : ASettingsGroup
        {
            public Group(string name, int id) : base(name, 0, id, 0) { GenericId = id; m_IsEnabled = true; }
            public override int Column => 0;
        }

        private class SettingsFile : AFileSetting
        {
            public SettingsFile(ASettingsGroup settings) { m_pSettings = settings; }
            public override int DownloadFast() => 0;
            public override string UserHeaderDescription { get; set; }
            public override int Create() => 0;
            public override string GetLanguageFromFile() => "English";
            public override int Read() => 0;
            public override int Write() => 0;
            public override int Download() => 0;
            public override int Upload() => 0;
            public override void ReleaseDescriptor() { }
            public override bool IsOpened() => true;
        }

        private static Setting current, delay;
        private static Group protection;

        private static SettingsFile MakeFile()
        {
            var root = new Group("Settings", 0);
            var group = protection = new Group("Protection", 1);
            root.AddChild(group);
            group.AddChild(new Setting(2, "Software version", ISetting.tagDataType.eTextualStringValue, "P139-305"));
            group.AddChild(current = new Setting(3, "Rated current", ISetting.tagDataType.eTextualStringValue, "5 A", "A")
                { Column = 10, Row = 2, MinValue = "1", MaxValue = "10", StepSize = "0,5" });
            group.AddChild(delay = new Setting(4, "Trip delay", ISetting.tagDataType.eTextualStringValue, "0.2 s", "s") { Column = 10, Row = 3 });
            group.AddChild(new Setting(5, "Service", ISetting.tagDataType.eTextualStringValue, "1") { Shown = false });
            group.AddChild(new Setting(6, "Plant reference", ISetting.tagDataType.eTextualStringValue, "Line 1 north") { Column = 0, Row = 4 });
            return new SettingsFile(root);
        }

        [Fact]
        public void SettingsHeaderDescriptionsAndTemplatesReachTheSettings()
        {
            var parser = new ASettingsDescriptionParser(MakeFile());
            parser.FullHeader = ASettingsDescriptionParser.DESCRIPTIONSBEGIN + ASettingsDescriptionParser.SETTINGEND
                + "3=Phase current" + ASettingsDescriptionParser.SETTINGEND
                + "1 = Main group" + ASettingsDescriptionParser.SETTINGEND
                + "no identifier" + ASettingsDescriptionParser.SETTINGEND
                + ASettingsDescriptionParser.DESCRIPTIONSEND
                + ASettingsDescriptionParser.TEMPLATESBEGIN + "4" + ASettingsDescriptionParser.SETTINGEND + ASettingsDescriptionParser.TEMPLATESEND;

            Assert.Equal(0, parser.ReadHeader());
            Assert.Equal("Phase current", current.Description);
            Assert.Equal(" Main group", protection.Description);
            Assert.True(delay.IsTemplate);
            Assert.False(current.IsTemplate);

            // A header without the descriptions section is refused.
            parser.FullHeader = "plain user comment";
            Assert.Equal(-3, parser.ReadHeader());
        }

        [Fact]
        public void WrittenHeaderIsReadBackIntoAnotherFile()
        {
            var written = new ASettingsDescriptionParser(MakeFile());
            current.Description = "Phase current";
            delay.IsTemplate = true;
            Assert.Equal(0, written.WriteHeader());

            var read = new ASettingsDescriptionParser(MakeFile());
            read.FullHeader = written.FullHeader;
            Assert.Equal(0, read.ReadHeader());
            Assert.Equal("Phase current", current.Description);
            Assert.True(delay.IsTemplate);
        }

        [Fact]
        public void CapeExportListsTheVisibleSettings()
        {
            string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            var device = new DataDevice(1, (int)ProtocolTypeEnum.IEC103, "Relay1", "", "P139", "9011", "P1399011", "", "", "", "4711", "", "", "", null);
            var export = new AFileSettings2CAPE(device, MakeFile(), false, false, false, false) { FilePath = folder, FileName = "relay.cape" };

            Assert.True(export.Export());

            string[] lines = System.IO.File.ReadAllLines(Path.Combine(folder, "relay.cape"), Encoding.GetEncoding(1252));
            Assert.Equal("%FileType: CAPE", lines[0]);
            Assert.Equal("%RelayType: IEC60870-103", lines[2]);
            Assert.Equal("%Firmware: P139-305", lines[4]);
            Assert.Equal("%SerialNumber: 4711", lines[5]);
            Assert.Contains("\"010.002\", \"Rated current\", \"Setting\", \"5\", \"A\", \"1\", \"10\", \"0.5\"", lines);
            Assert.Contains("\"010.003\", \"Trip delay\", \"Setting\", \"0.2\", \"s\", \"\", \"\", \"\"", lines);
            Assert.DoesNotContain(lines, l => l.Contains("Service"));
            // A text value without a unit keeps its spaces.
            Assert.Contains(lines, l => l.StartsWith("\"000.004\", \"Plant reference\", \"Setting\", \"Line 1 north\", \"\""));
        }
    }
}
