/*
 * Single-value operand read as text, int, uint or double, each read with an overload taking an
 * IUnit argument; writes take text and return a bool.
 */
using Lorvenia.SettingConverter.Interface.Rules.Units;

namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    /// <summary>
    /// Represents an XML scalar operand.
    /// </summary>
    public interface IScalarOperand : IOperand
    {
        string GetValue();

        string GetValue(IUnit unit);

        bool SetValue(string value);

        int GetIntValue();

        int GetIntValue(IUnit unit);

        uint GetUIntValue();

        uint GetUIntValue(IUnit unit);

        double GetDoubleValue();

        double GetDoubleValue(IUnit unit);
    }
}
