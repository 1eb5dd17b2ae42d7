/*
 * Exposes three user settings as static properties that read and write by key on whichever
 * ApplicationSettingsBase is assigned to Settings, and declares a settings class with those keys
 * and their defaults.
 */
using System.Configuration;
using System.Drawing;
using IEC61850_IED_Configurator;

namespace IEC61850_IED_Configurator;

public class SettingsPropertyProxy
{
    /// <summary>
    /// Must be assigned before any property is used, and must define every key those properties
    /// use.
    /// </summary>
    public static ApplicationSettingsBase Settings;

    public static bool New_Always_install_templates
    {
        get => (bool)Settings["New_Always_install_templates"];
        set => Settings["New_Always_install_templates"] = value;
    }

    public static string IEC_Edition
    {
        get => (string)Settings["IEC_Edition"];
        set => Settings["IEC_Edition"] = value;
    }

    public static Size New_Size
    {
        // The unboxing cast throws if the stored value is not a Size.
        get => (Size)Settings["New_Size"];
        set => Settings["New_Size"] = value;
    }
}

internal class DefaultMCLSettings : ApplicationSettingsBase
{
    [UserScopedSetting]
    [DefaultSettingValue("false")]
    public bool New_Always_install_templates
    {
        get => (bool)this["New_Always_install_templates"];
        set => this["New_Always_install_templates"] = value;
    }

    [UserScopedSetting]
    [DefaultSettingValue("2")]
    public string IEC_Edition
    {
        get => (string)this["IEC_Edition"];
        set => this["IEC_Edition"] = value;
    }

    /// <summary>
    /// The default "600, 600" is converted to a Size of width 600 and height 600.
    /// </summary>
    [UserScopedSetting]
    [DefaultSettingValue("600, 600")]
    public Size New_Size
    {
        get => (Size)this["New_Size"];
        set => this["New_Size"] = value;
    }
}
