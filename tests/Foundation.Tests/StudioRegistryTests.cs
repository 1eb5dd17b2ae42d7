using Microsoft.Win32;
using Xunit;

namespace Foundation.Tests
{
    public class StudioRegistryTests
    {
        [Fact]
        public void StudioSettingsValueIsWrittenAndReadBack()
        {
            Studio.Registry.AppRegistry.SetValue<string>("TestSetting", "on", RegistryValueKind.String);
            Assert.Equal("on", Studio.Registry.AppRegistry.GetValue<string>("TestSetting", null, true));
            // Only the user hive is written; the machine hive gives the default.
            Assert.Equal("off", Studio.Registry.AppRegistry.GetValue<string>("TestSetting", "off", false));
        }
    }
}
