using System.Configuration;

namespace Studio.Tools.CCT.Properties
{
    /// <summary>
    /// The curve tool's user settings.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("en-GB")]
        public string AppLanguagePrefered
        {
            get { return (string)this["AppLanguagePrefered"]; }
            set { this["AppLanguagePrefered"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("0")]
        public int ConnectionType
        {
            get { return (int)this["ConnectionType"]; }
            set { this["ConnectionType"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("1")]
        public int DeviceAddress
        {
            get { return (int)this["DeviceAddress"]; }
            set { this["DeviceAddress"] = value; }
        }
    }
}
