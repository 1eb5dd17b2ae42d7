using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

/// <summary>
/// A setting that is never put into the usage profile.
/// </summary>
public class ExcludedSetting : RegistrySetting
{
	public ExcludedSetting(string registryName, string defaultValue) : base(registryName, defaultValue)
	{
	}
}
