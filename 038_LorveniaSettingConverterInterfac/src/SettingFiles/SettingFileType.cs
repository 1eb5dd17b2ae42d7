/*
 * Kinds of setting file an item can come from, each with a Description attribute text. Variable's
 * text is "Vars", which differs from its member name.
 */
using System.ComponentModel;

namespace Lorvenia.SettingConverter.Interface.SettingFiles
{
    public enum SettingFileType
    {
        [Description("Unknown")] Unknown,
        [Description("Vars")] Variable,
        [Description("Input")] Input,
        [Description("Default")] Default,
        [Description("Output")] Output,
        [Description("Template")] Template,
        [Description("Matrix")] Matrix,
        [Description("Sepam")] Sepam,
        [Description("P20Xml")] P20Xml
    }
}
