using System.Collections.Specialized;
using Melrovex.Common;
using Studio.Settings;
using Xunit;

namespace Foundation.Tests
{
    public class StudioSettingsTests
    {
        private class Filter : IFilter
        {
            public string Name { get; set; }
            public bool Configurable { get { return true; } }
            public bool Enabled { get; set; }
            public bool IsExclusive { get { return false; } }
            public bool IsApplicable(object element) { return true; }
        }

        [Fact]
        public void SerialConnectionIsPackedAndParsedBack()
        {
            StringCollection setting = Tools.SetSerialConnectionStringCollection(new StringCollection(), "COM3", 19200, 1, 12, 8, 2, 1);

            Assert.True(Tools.ParseSerialConnectionStringCollection(setting, out string port, out int baud, out int framing,
                out int address, out int dataBits, out int parity, out int stopBits));
            Assert.Equal(new object[] { "COM3", 19200, 1, 12, 8, 2, 1 }, new object[] { port, baud, framing, address, dataBits, parity, stopBits });

            setting.RemoveAt(6);
            Assert.False(Tools.ParseSerialConnectionStringCollection(setting, out port, out baud, out framing,
                out address, out dataBits, out parity, out stopBits));
            Assert.Equal(string.Empty, port);
        }

        [Fact]
        public void EventFiltersAreSavedAsXmlAndReadBack()
        {
            Tools.SaveEventFilter(new Filter { Name = "Trip", Enabled = false });
            Tools.SaveEventFilter(new Filter { Name = "Alarm", Enabled = true });
            Studio.Settings.Properties.Settings.Default.Save();
            Studio.Settings.Properties.Settings.Default.Reload();

            Assert.False(Tools.ReadEventFilter("TRIP"));
            Assert.True(Tools.ReadEventFilter("alarm"));
        }
    }
}
