/*
 * Operand holding values by string key, readable as text, int, uint or double, and writable as
 * text.
 */
namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public interface IMapOperand : IOperand
    {
        string GetValue(string key);

        bool SetValue(string key, string value);

        int GetIntValue(string key);

        uint GetUIntValue(string key);

        double GetDoubleValue(string key);
    }
}
