/*
 * Range kinds of a parameter: NoRange is 0, then STRING, the signed and unsigned integer widths
 * with numbered variants, ENUM, SET and RANGE take 1 through 16.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public enum VampsetFileParameterRangeType
    {
        NoRange = 0,
        STRING,
        i8,
        i16,
        i32,
        i32_1,
        i32_2,
        i32_3,
        u8,
        u16,
        u32,
        u32_1,
        u32_2,
        u32_3,
        ENUM,
        SET,
        RANGE
    }
}
