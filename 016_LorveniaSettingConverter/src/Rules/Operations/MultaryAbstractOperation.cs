using System.Collections.Generic;
using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Represents an operation with any number of operands ex: y=add(a, b, c)
    /// </summary>
    public abstract class MultaryAbstractOperation : Operation
    {
        protected MultaryAbstractOperation(OperandResultType resultType, OperandType type, IEnumerable<IOperand> operands) : base(resultType, type, operands)
        {
        }

        /// <summary>
        /// Operand at the given position as the asked kind; null when it is of another kind.
        /// </summary>
        protected T GetTypedOperand<T>(int index) where T : class, IOperand => GetOperand(index) as T;
    }
}
