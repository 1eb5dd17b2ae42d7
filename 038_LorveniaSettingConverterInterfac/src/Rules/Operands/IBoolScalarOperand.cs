/*
 * Boolean scalar operand, read as text or as bool and written as text.
 */
namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public interface IBoolScalarOperand : IOperand
    {
        string GetValue();

        bool SetValue(string value);

        bool GetBoolValue();
    }
}
