using JaldeMex.SoftwareUpdate;

/// <summary>
/// Whether the user allowed the usage profile to be sent; off until allowed.
/// </summary>
public sealed class ActivationState : ExcludedSetting
{
	public ActivationState() : base(SettingNames.UsageUploadSetting, Constants.kSettingNotEnabled)
	{
	}

	public bool IsActivated
	{
		get { return SettingsValue == Constants.kSettingEnabled; }
		set { SettingsValue = value ? Constants.kSettingEnabled : Constants.kSettingNotEnabled; }
	}
}
