using System.IO;
using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;
using JaldeMex.SoftwareUpdate.ViewModels.TabSettings;

namespace JaldeMex.SoftwareUpdate.ViewModels.Settings
{
    /// <summary>
    /// Settings panel: download folder and speed.
    /// </summary>
    public sealed class DownloadSettingsView : IViewModelBase
    {
        private readonly DownloadSettings location;
        private readonly RegistrySetting maximalSpeed;

        public DownloadSettingsView() : this(new DownloadSettings(), new RegistrySetting(SettingNames.MaximalDownloadSpeedSetting, "0"))
        {
        }

        private DownloadSettingsView(DownloadSettings location, RegistrySetting maximalSpeed)
            : base(LocalizedText.General_Downloads(), new ISettingValue[] { location, maximalSpeed })
        {
            this.location = location;
            this.maximalSpeed = maximalSpeed;
        }

        public DirectoryInfo DownloadLocation
        {
            get { return location.DownloadLocation; }
            set { location.DownloadLocation = value; }
        }

        public void SetMaximalDownloadSpeedToDefault()
        {
            maximalSpeed.ResetSetting();
        }
    }
}
