#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    /// <summary>
    /// Folder categories a group can belong to, from General to Sysmode, with Unknown as the 0
    /// default.
    /// </summary>
    public enum VampsetFileGroupFolder
    {
        Unknown,
        General,
        Measurements,
        Control,
        Protection,
        Matrix,
        Logs,
        Communication,
        Documentation,
        DeviceTest,
        Sysmode
    }
}
