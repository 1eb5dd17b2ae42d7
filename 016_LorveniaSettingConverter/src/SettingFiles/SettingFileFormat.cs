/*
 * Setting file formats known inside this assembly; Unknown is 0, the default value.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    internal enum SettingFileFormat
    {
        Unknown,
        P20Xml,
        P3Vampset,
        P5Vampset,
        S20,
        S40
    }
}
