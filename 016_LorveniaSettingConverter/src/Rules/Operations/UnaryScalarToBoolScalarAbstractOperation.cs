using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Test on one scalar operand, with a bool result.
    /// </summary>
    public abstract class UnaryScalarToBoolScalarAbstractOperation : UnaryAbstractOperation, IBoolScalarOperand
    {
        protected IScalarOperand Operand => operands[0] as IScalarOperand;

        protected UnaryScalarToBoolScalarAbstractOperation(OperandType type, IOperand operand) : base(OperandResultType.BoolScalar, type, operand)
        {
            if (!(operand is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar);
            }
        }

        public abstract bool GetBoolValue();

        public string GetValue()
        {
            return GetBoolValue().ToString(Globals.InternalFormatProvider).ToLowerInvariant();
        }

        public bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(UnaryScalarToBoolScalarAbstractOperation), nameof(SetValue)));
        }
    }
}
