using System.ComponentModel;

namespace Lorvenia.SettingConverter.Interface.SettingFiles
{
    /// <summary>
    /// The Description attribute holds the display name of each source.
    /// </summary>
    public enum SettingFileType
    {
        [Description("Unknown")] Unknown,
        [Description("Vars")] Vars,
        [Description("Input")] Input,
        [Description("Default")] Default,
        [Description("Output")] Output
    }
}
