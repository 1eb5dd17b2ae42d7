/*
 * Nesting level of a group entry: Device is 0, Group is 1 and Subgroup is 2.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public enum VampsetFileGroupType
    {
        Device = 0x0000,
        Group = 0x0001,
        Subgroup = 0x0002
    }
}
