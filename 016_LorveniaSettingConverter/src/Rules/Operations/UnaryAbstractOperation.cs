using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Represent an unary operation ex: y=exp(x)
    /// </summary>
    public abstract class UnaryAbstractOperation : Operation
    {
        /// <summary>
        /// Forwards the one operand, its operand kind and result kind to Operation.
        /// </summary>
        protected UnaryAbstractOperation(OperandResultType resultType, OperandType type, IOperand operand) : base(resultType, type, operand)
        {
        }
    }
}
