using System;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// How often to check for updates and to tell the user about them.
    /// </summary>
    public interface INotificationSettings
    {
        event EventHandler SettingsChanged;

        /// <summary>
        /// Period of the cyclic timer.
        /// </summary>
        TimeSpan SleepPeriod { get; }

        /// <summary>
        /// A check is started at the latest this long after the previous one.
        /// </summary>
        TimeSpan MaxTimeToNextCheckForUpdates { get; }

        TimeSpan NewCriticalUpdatePeriod { get; }

        TimeSpan AvailableCriticalUpdatePeriod { get; }

        TimeSpan NewNormalUpdatePeriod { get; }
    }
}
