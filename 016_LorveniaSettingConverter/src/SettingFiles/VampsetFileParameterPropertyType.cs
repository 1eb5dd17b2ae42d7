/*
 * Property kinds of a parameter. Unknown is placed last rather than at 0, so the default of an
 * unassigned value is Parameter.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public enum VampsetFileParameterPropertyType
    {
        Parameter,
        Unit,
        Length,
        Label,
        Desc,
        Access,
        ReadAccess,
        WriteAccess,
        Range,
        Value,
        ValuePrev,
        TypeFlags,
        DependValue,
        ValueCount,
        ValueType,
        ItemRead,
        Unknown
    };
}
