using System;
using System.IO;

/// <summary>
/// Fixed values of the update agent's program.
/// </summary>
public static class Constants
{
	public static readonly Guid ProductCodeSesu = JaldeMex.SesuBrick.Constants.ProductCodeSesu;

	public const string kSesuProductName = "Software Update";

	// Values of on/off settings
	public const string kSettingEnabled = "1";
	public const string kSettingNotEnabled = "0";

	// Registry value that remembers whether the tray icon was shown
	public const string kNotifyIconKeyName = "NotifyIconVisible";

	// Property names
	public const string kCurrentSettingsViewModel = "CurrentSettingsView";
	public const string kResetAllSettingsEnabled = "ResetAllSettingsEnabled";
	public const string kIsCategoryListboxEnabled = "CategoryListboxEnable";

	// Tray icons
	public const string kAppIcon = "pack://application:,,,/JaldeMex;component/Resources/App.ico";
	public const string kUpdateAvailableIcon = "pack://application:,,,/JaldeMex;component/Resources/UpdateAvailable.ico";
	public const string kCriticalUpdateAvailableIcon = "pack://application:,,,/JaldeMex;component/Resources/CriticalUpdateAvailable.ico";
	public const string kNoUpdateAvailableIcon = "pack://application:,,,/JaldeMex;component/Resources/NoUpdateAvailable.ico";

	// Supported languages
	public const string languages_en_US = "en-US";
	public const string languages_de_DE = "de-DE";
	public const string languages_es_ES = "es-ES";
	public const string languages_fr_FR = "fr-FR";
	public const string languages_it_IT = "it-IT";
	public const string languages_ja_JP = "ja-JP";
	public const string languages_ko_KR = "ko-KR";
	public const string languages_ru_RU = "ru-RU";
	public const string languages_zh_TW = "zh-TW";
	public const string languages_zh_CN = "zh-CN";

	/// <summary>
	/// Folder of the usage-profile clients of the agent.
	/// </summary>
	public static string FncStoragePath
	{
		get { return Path.Combine(JaldeMex.SesuBrick.Constants.SesuLocalAppDataDirectory, "Fnc"); }
	}
}
