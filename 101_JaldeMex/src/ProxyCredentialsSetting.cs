/*
 * Stores whether proxy credentials are needed as a registry setting that defaults to the
 * not-enabled constant, and maps its two known string values to a bool.
 */
using System.Windows;

using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

public sealed class ProxyCredentialsSetting : RegistrySetting
{
	public ProxyCredentialsSetting() : base(SettingNames.ProxyCredentialsSetting, Constants.kSettingNotEnabled)
	{
	}

	public bool ProxyCredentialsRequired
	{
		get
		{
			string settingsValue = SettingsValue;

			if (settingsValue == Constants.kSettingEnabled)
			{
				return true;
			}
			if (settingsValue == Constants.kSettingNotEnabled)
			{
				return false;
			}
			// Unrecognized values are reset, and then read again through this getter.
			ResetSetting();

			return ProxyCredentialsRequired;
		}
		set
		{
			SettingsValue = value ? Constants.kSettingEnabled : Constants.kSettingNotEnabled;
		}
	}
}
