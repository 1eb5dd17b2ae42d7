using System;
using System.Globalization;
using System.IO;
using JaldeMex.SesuBrick;
using JaldeMex.SoftwareUpdate;
using Xunit;

namespace JaldeMex.Tests
{
    [Collection("JaldeMex")]
    public class SettingsTests
    {
        [Fact]
        public void SettingsAreStoredAndReadBackByTheirUsers()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                Assert.False(new ProxyEnabledSetting().IsProxyEnabled);
                new ProxyEnabledSetting { IsProxyEnabled = true };
                new ProxyCredentialsSetting { ProxyCredentialsRequired = true, SettingsValueInFile = "proxy secret" };
                RegistryUtilities.WriteSettingToRegistry(SettingNames.ProxyAddressSetting, "http://127.0.0.1:3128/");
                new LanguageSetting { Language = new CultureInfo("de-DE") };
                new WeeklyUpdateCheckSetting { Period = TimeSpan.FromDays(3) };

                Assert.True(new ProxyEnabledSetting().IsProxyEnabled);
                Assert.Equal("de-DE", new LanguageSetting().Language.Name);
                Assert.Equal(TimeSpan.FromDays(3), new WeeklyUpdateCheckSetting().Period);
                ProxyDescription proxy = RegistryUtilities.GetProxyDescription();
                Assert.Equal("http://127.0.0.1:3128/", proxy.ProxyAddress);
                Assert.Equal("proxy secret", proxy.ProxyCredential.Password);
                Assert.DoesNotContain("proxy secret", File.ReadAllText(Path.Combine(SesuBrick.Constants.SesuLocalAppDataDirectory, "Settings.enc")));
            }
        }

        [Fact]
        public void UnknownStoredValuesFallBackToTheDefault()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                RegistryUtilities.WriteSettingToRegistry(SettingNames.ProxyUsageSetting, "maybe");
                RegistryUtilities.WriteSettingToRegistry(SettingNames.UserSelectedLanguageSetting, "1053");
                RegistryUtilities.WriteSettingToRegistry(SettingNames.WeeklyUpdateCheck, "weekly");

                Assert.False(new ProxyEnabledSetting().IsProxyEnabled);
                Assert.Equal(Constants.kSettingNotEnabled, RegistryUtilities.ReadSettingFromRegistry(SettingNames.ProxyUsageSetting, string.Empty));
                Assert.Equal(LanguageSetting.DefaultCultureName, new LanguageSetting().Language.Name);
                Assert.Equal(TimeSpan.FromDays(7), new WeeklyUpdateCheckSetting().Period);
            }
        }
    }
}
