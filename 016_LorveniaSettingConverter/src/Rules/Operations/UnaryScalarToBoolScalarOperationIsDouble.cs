using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarToBoolScalarOperationIsDouble : UnaryScalarToBoolScalarAbstractOperation
    {
        public UnaryScalarToBoolScalarOperationIsDouble(IOperand operand) : base(OperandType.IsDouble, operand)
        {
        }

        public override bool GetBoolValue()
        {
            return ExpressionFactory.IsDouble(Operand.GetValue());
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.IsDoubleFormat, Operand.ToFormattedString(format));
        }
    }
}
