/*
 * Operand whose value is a unit, read and written as text.
 */
namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public interface IUnitOperand : IOperand
    {
        string GetValue();

        bool SetValue(string value);
    }
}
