/*
 * Classifies the runtime type of a value, including unknown and null cases.
 */
namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public enum OperandValueType
    {
        Unknown,
        Null,
        Bool,
        Int,
        UInt,
        Double,
        Text
    }
}
