/*
 * Column roles in a table: Enable, Value and Parameter, numbered 0 to 2.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public enum VampsetFileTableColumnType
    {
        Enable,
        Value,
        Parameter
    }
}
