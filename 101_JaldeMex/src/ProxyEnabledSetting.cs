/*
 * Stores whether a proxy is used as a registry setting that defaults to the not-enabled constant,
 * read and written as a bool through IsProxyEnabled.
 */
using System.Windows;

using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

/// <summary>
/// Settings for proxy.
/// </summary>
public sealed class ProxyEnabledSetting : RegistrySetting
{
	public ProxyEnabledSetting() : base(SettingNames.ProxyUsageSetting, Constants.kSettingNotEnabled)
	{
	}

	public bool IsProxyEnabled
	{
		get
		{
			string settingsValue = SettingsValue;

			if (settingsValue == Constants.kSettingNotEnabled)
			{
				return false;
			}
			if (settingsValue == Constants.kSettingEnabled)
			{
				return true;
			}
			// Any other stored string calls ResetSetting, and the getter then reads the value
			// again.
			ResetSetting();

			return IsProxyEnabled;
		}
		set
		{
			SettingsValue = value ? Constants.kSettingEnabled : Constants.kSettingNotEnabled;
		}
	}
}
