/*
 * Operand that holds an indexed list of child operands, which can be counted, read, replaced,
 * appended and removed.
 */
using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Interface.Rules.Operations
{
    public interface IOperation : IOperand
    {
        int GetOperandCount();

        IOperand GetOperand(int index);

        void SetOperand(int index, IOperand operand);

        void AddOperand(IOperand operand);

        void DeleteOperand(int index);
    }
}
