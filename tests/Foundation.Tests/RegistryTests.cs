using Melrovex.Registry;
using Microsoft.Win32;
using Xunit;

namespace Foundation.Tests
{
    public class RegistryTests
    {
        [Fact]
        public void ApplicationValueIsWrittenAndReadBack()
        {
            AppRegistry.SetValue("TestValue", "42");
            Assert.Equal("42", AppRegistry.GetCurrentUserValueAsString("TestValue"));
            AppRegistry.SetValue<int>("TestNumber", 7, RegistryValueKind.DWord);
            Assert.Equal(7, AppRegistry.GetValue("TestNumber", 0, true));
        }
    }
}
