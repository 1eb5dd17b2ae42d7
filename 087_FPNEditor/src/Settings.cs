using System.Configuration;
using System.Drawing;

namespace FPN_Editor
{
    /// <summary>
    /// The fPN editor's user settings; it also holds the settings the configurator's windows read
    /// through SettingsPropertyProxy.
    /// </summary>
    public sealed class Settings : ApplicationSettingsBase
    {
        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        public static Settings Default
        {
            get { return defaultInstance; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("1.0")]
        public string DefaultMappedSCLVersion
        {
            get { return (string)this["DefaultMappedSCLVersion"]; }
            set { this["DefaultMappedSCLVersion"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("True")]
        public bool ValidateDTTinSCD
        {
            get { return (bool)this["ValidateDTTinSCD"]; }
            set { this["ValidateDTTinSCD"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("True")]
        public bool ValidateSCDAgainstSchema
        {
            get { return (bool)this["ValidateSCDAgainstSchema"]; }
            set { this["ValidateSCDAgainstSchema"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("True")]
        public bool AddMissingLLN0LPHD
        {
            get { return (bool)this["AddMissingLLN0LPHD"]; }
            set { this["AddMissingLLN0LPHD"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("False")]
        public bool New_Always_install_templates
        {
            get { return (bool)this["New_Always_install_templates"]; }
            set { this["New_Always_install_templates"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("2")]
        public string IEC_Edition
        {
            get { return (string)this["IEC_Edition"]; }
            set { this["IEC_Edition"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("600, 600")]
        public Size New_Size
        {
            get { return (Size)this["New_Size"]; }
            set { this["New_Size"] = value; }
        }
    }
}
