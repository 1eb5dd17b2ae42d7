using System.Collections.ObjectModel;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.View.Module.Modbus.Documents;
using Xunit;

namespace ProtocolModules.Tests
{
    public class StudioViewModuleModbusTests
    {
        // A binary setting as the Modbus driver hands it to the settings document.
        private class Setting : ASettingElement, ISetting
        {
            public Setting(string value, params string[] bitNames)
            {
                Name = "Trip flags"; Value = value; IndexStrings = new ReadOnlyCollection<string>(bitNames);
                MinValue = MaxValue = StepSize = Unit = string.Empty;
            }
            public override bool IsGroup => false;
            public override bool Visible => true;
            public override bool Enabled => true;
            public void ResetInitialValue() { }
            public string DefaultValue { get; set; }
            public bool EnabledFPC => true;
            public string GUID => string.Empty;
            public string InitialValue => Value;
            public ReadOnlyCollection<string> IndexStrings { get; }
            public string MaxValue { get; set; }
            public string MinValue { get; set; }
            public bool Modified => false;
            public string StepSize { get; set; }
            public string Unit { get; set; }
            public bool CapeExportable => false;
            public string CapeType => string.Empty;
            public string Value { get; set; }
            public string ValuePresentation => Value;
            public ReadOnlyCollection<ISetting> DependentSettings => null;
            public ISetting.tagDataType Type => ISetting.tagDataType.STL2_TYPE_BIN;
            public int Row { get; set; }
            public int Column { get; set; }
        }

        [Fact]
        public void BinarySettingShowsItsBitsWhenOnlyLabelsBeyondItsWidthAreNamed()
        {
            // The value has two bits; the only named label is the third, which has no bit.
            var item = new ModbusSettingsDocumentItem(null, new Setting("01", "", "", "Spare"), null);

            Assert.Equal("01", item.Value);
        }
    }
}
