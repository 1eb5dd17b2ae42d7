using System.IO;

using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

/// <summary>
/// The folder updates are downloaded to.
/// </summary>
public sealed class DownloadSettings : RegistrySetting
{
	/// <summary>
	/// Default download folder: the agent's data folder.
	/// </summary>
	public static readonly string DefaultDownloadFolder = JaldeMex.SesuBrick.Constants.SesuLocalAppDataDirectory;

	public DownloadSettings() : base(SettingNames.DownloadLocationSetting, DefaultDownloadFolder)
	{
	}

	public DirectoryInfo DownloadLocation
	{
		get { return new DirectoryInfo(string.IsNullOrEmpty(SettingsValue) ? DefaultDownloadFolder : SettingsValue); }
		set { SettingsValue = value.FullName; }
	}
}
