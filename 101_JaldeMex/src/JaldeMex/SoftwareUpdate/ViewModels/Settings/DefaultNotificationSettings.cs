using System;
using System.ComponentModel;
using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;

namespace JaldeMex.SoftwareUpdate.ViewModels.Settings
{
    /// <summary>
    /// Settings panel: how often to check for updates and to tell about them.
    /// </summary>
    public sealed class DefaultNotificationSettings : IViewModelBase, INotificationSettings
    {
        private readonly TimedSetting newCritical;
        private readonly TimedSetting availableCritical;
        private readonly WeeklyUpdateCheckSetting newNormal;

        public DefaultNotificationSettings() : this(new TimedSetting(SettingNames.NewCriticalUpdatePeriodSetting, TimeSpan.FromSeconds(15)),
            new TimedSetting(SettingNames.AvailableCriticalUpdatePeriodSetting, TimeSpan.FromDays(1)), new WeeklyUpdateCheckSetting())
        {
        }

        private DefaultNotificationSettings(TimedSetting newCritical, TimedSetting availableCritical, WeeklyUpdateCheckSetting newNormal)
            : base(LocalizedText.General_Notifications(), new ISettingValue[] { newCritical, availableCritical, newNormal })
        {
            this.newCritical = newCritical;
            this.availableCritical = availableCritical;
            this.newNormal = newNormal;
            foreach (ISettingValue setting in Settings)
            {
                ((INotifyPropertyChanged)setting).PropertyChanged += (sender, e) => SettingsChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public event EventHandler SettingsChanged;

        public TimeSpan SleepPeriod => Global.AreSesuCyclesInSpeedupMode() ? TimeSpan.FromMinutes(1) : TimeSpan.FromMinutes(10);

        public TimeSpan MaxTimeToNextCheckForUpdates => Global.AreSesuCyclesInSpeedupMode() ? TimeSpan.FromMinutes(5) : TimeSpan.FromDays(1);

        public TimeSpan NewCriticalUpdatePeriod => newCritical.Period;

        public TimeSpan AvailableCriticalUpdatePeriod => availableCritical.Period;

        public TimeSpan NewNormalUpdatePeriod => newNormal.Period;
    }
}
