/*
 * Base contract for rule operands: arity, result type, operand type and unit, plus unit
 * replacement and formatted output chosen by OperandFormat.
 */
using Lorvenia.SettingConverter.Interface.Rules.Units;

namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    /// <summary>
    /// Represents an XML operand.
    /// </summary>
    public interface IOperand
    {
        OperandArity Arity { get; }

        OperandResultType ResultType { get; }

        OperandType Type { get; }

        IUnit Unit { get; }

        void SetUnit(IUnit unit);

        string ToFormattedString(OperandFormat format);
    }
}
