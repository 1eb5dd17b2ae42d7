using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Binary operation with a bool result.
    /// </summary>
    public abstract class BinaryBoolScalarAbstractOperation : BinaryAbstractOperation, IBoolScalarOperand
    {
        protected BinaryBoolScalarAbstractOperation(OperandType type, IOperand operand1, IOperand operand2) : base(OperandResultType.BoolScalar, type, operand1, operand2)
        {
        }

        public abstract bool GetBoolValue();

        public string GetValue()
        {
            return GetBoolValue().ToString(Globals.InternalFormatProvider).ToLowerInvariant();
        }

        public bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryBoolScalarAbstractOperation), nameof(SetValue)));
        }
    }
}
