/// <summary>
/// Names of the agent's settings in the registry (below JaldeMex.SesuBrick.Constants.RegistryPath).
/// </summary>
public static class SettingNames
{
    public const string WeeklyUpdateCheck = "WeeklyUpdateCheck";
    public const string DownloadAndInstallAtClosingWindowSetting = "DownloadAndInstallAtClosingWindow";
    public const string ProxyUsageSetting = "ProxyUsage";
    public const string ProxyAddressSetting = "ProxyAddress";
    public const string ProxyCredentialsSetting = "ProxyCredentials";
    public const string ProxyUserSetting = "ProxyUser";
    public const string UserSelectedLanguageSetting = "UserSelectedLanguage";
    public const string Language = UserSelectedLanguageSetting;
    public const string ProductKey = "ProductKey";
    public const string SpeedupMode = "SpeedupMode";
    public const string DownloadLocationSetting = "DownloadLocation";
    public const string UsageUploadSetting = "UsageUpload";
    public const string AutomaticDownloadSetting = "AutomaticDownload";
    public const string MaximalDownloadSpeedSetting = "MaximalDownloadSpeed";
    public const string NewCriticalUpdatePeriodSetting = "NewCriticalUpdatePeriod";
    public const string AvailableCriticalUpdatePeriodSetting = "AvailableCriticalUpdatePeriod";
}
