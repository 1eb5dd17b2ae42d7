using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Text test on two scalar operands, with a bool result.
    /// </summary>
    public abstract class BinaryBoolScalarTextAbstractOperation : BinaryBoolScalarAbstractOperation
    {
        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        protected BinaryBoolScalarTextAbstractOperation(OperandType type, IOperand operand1, IOperand operand2) : base(type, operand1, operand2)
        {
            if (!(operand1 is IScalarOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }
    }
}
