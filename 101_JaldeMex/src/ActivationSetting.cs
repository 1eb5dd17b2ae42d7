/*
 * Wraps a registry-backed setting, created with the enabled constant as its default, as a bool
 * that is read and written through IsActivated.
 */
using System.Windows.Controls;
using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

/// <summary>
/// A setting of SESU
/// </summary>
public sealed class ActivationSetting : RegistrySetting
{
	public ActivationSetting() : base(SettingNames.DownloadAndInstallAtClosingWindowSetting, Constants.kSettingEnabled)
	{
	}

	public bool IsActivated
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
			// A stored string that matches neither constant triggers ResetSetting, and then this
			// getter reads the value again.
			ResetSetting();

			return IsActivated;
		}
		set
		{
			SettingsValue = value ? Constants.kSettingEnabled : Constants.kSettingNotEnabled;
		}
	}
}
