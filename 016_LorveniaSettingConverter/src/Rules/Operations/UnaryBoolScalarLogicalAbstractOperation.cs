using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Logical operation on one bool operand, with a bool result.
    /// </summary>
    public abstract class UnaryBoolScalarLogicalAbstractOperation : UnaryAbstractOperation, IBoolScalarOperand
    {
        protected IBoolScalarOperand Operand => operands[0] as IBoolScalarOperand;

        protected UnaryBoolScalarLogicalAbstractOperation(OperandType type, IOperand operand) : base(OperandResultType.BoolScalar, type, operand)
        {
            if (!(operand is IBoolScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.BoolScalar);
            }
        }

        public abstract bool GetBoolValue();

        public string GetValue()
        {
            return GetBoolValue().ToString(Globals.InternalFormatProvider).ToLowerInvariant();
        }

        public bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(UnaryBoolScalarLogicalAbstractOperation), nameof(SetValue)));
        }
    }
}
