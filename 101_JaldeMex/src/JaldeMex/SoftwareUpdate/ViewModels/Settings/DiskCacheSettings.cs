using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

namespace JaldeMex.SoftwareUpdate.ViewModels.Settings
{
    /// <summary>
    /// Settings panel: whether updates are downloaded as soon as they are found.
    /// </summary>
    public sealed class DiskCacheSettings : IViewModelBase, IDownloadSettings
    {
        private static readonly RegistrySetting automaticDownload = new RegistrySetting(SettingNames.AutomaticDownloadSetting, Constants.kSettingEnabled);

        public DiskCacheSettings() : base(LocalizedText.General_DiskCache(), new ISettingValue[] { automaticDownload })
        {
        }

        /// <summary>
        /// Default size limit of the kept downloads, in bytes (2 GB).
        /// </summary>
        public static long DefaultCacheSizeLimit()
        {
            return 2147483648L;
        }

        public bool GetAutomaticDownloadValue()
        {
            return automaticDownload.SettingsValue == Constants.kSettingEnabled;
        }

        public bool IsCheckedAutomaticDownload
        {
            get { return GetAutomaticDownloadValue(); }
            set { automaticDownload.SettingsValue = value ? Constants.kSettingEnabled : Constants.kSettingNotEnabled; }
        }
    }
}
