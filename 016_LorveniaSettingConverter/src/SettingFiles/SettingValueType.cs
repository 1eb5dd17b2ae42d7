/*
 * Kinds of setting value. The template value names have no element for MultipleSelectionEnum,
 * SingleSelectionTable or MultipleSelectionTable.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public enum SettingValueType
    {
        Unknown,
        Text,
        Int,
        UInt,
        Double,
        Enum,
        MultipleSelectionEnum,
        Radio,
        Check,
        Matrix,
        DateTime,
        Bit,
        BitMask,
        SingleSelectionTable,
        MultipleSelectionTable
    }
}
