using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// True when the variable operand names a setting that is present and not hidden.
    /// </summary>
    internal class UnaryBoolScalarVariableOperationExists : UnaryAbstractOperation, IBoolScalarOperand
    {
        protected IVariableOperand Operand => operands[0] as IVariableOperand;

        public UnaryBoolScalarVariableOperationExists(IOperand operand) : base(OperandResultType.BoolScalar, OperandType.Exists, operand)
        {
            if (!(operand is IVariableOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Variable);
            }
        }

        public bool GetBoolValue()
        {
            return Operand.Exists;
        }

        public string GetValue()
        {
            return GetBoolValue().ToString(Globals.InternalFormatProvider).ToLowerInvariant();
        }

        public bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(UnaryBoolScalarVariableOperationExists), nameof(SetValue)));
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.ExistsFormat, Operand.ToFormattedString(format));
        }
    }
}
