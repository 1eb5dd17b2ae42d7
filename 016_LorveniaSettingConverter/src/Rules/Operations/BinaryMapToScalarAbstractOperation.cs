using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// binary Map To Scalar Abstract Operation
    /// </summary>
    public abstract class BinaryMapToScalarAbstractOperation : BinaryScalarAbstractOperation
    {
        /// <summary>
        /// 1st Map Operand
        /// </summary>
        /// <exception cref="ExpressionException/">
        protected IMapOperand Operand1 => operands[0] as IMapOperand;
        /// <summary>
        /// 2nd Scalar Operand
        /// </summary>
        /// <exception cref="ExpressionException/">
        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="type">type</param>
        /// <param name="operand1">1st Operand</param>
        /// <param name="operand2">2nd Operand</param>
        /// <exception cref="ArgumentNullException"/>
        /// <exception cref="ExpressionException/">
        protected BinaryMapToScalarAbstractOperation(OperandType type, IOperand operand1, IOperand operand2) : base(type, operand1, operand2)
        {
            // Both operand kinds are checked at construction so the typed accessors above can be
            // used later without checking for null. The order is fixed: the map comes first and
            // the scalar second.
            if (!(operand1 is IMapOperand) || !(operand2 is IScalarOperand))
            {
                // The exception reports the expected pair in operand order, map then scalar.
                throw NewInvalidOperandTypeException(OperandResultType.Map, OperandResultType.Scalar);
            }
        }
    }
}
