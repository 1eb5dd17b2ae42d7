using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarToBoolScalarOperationIsInt : UnaryScalarToBoolScalarAbstractOperation
    {
        public UnaryScalarToBoolScalarOperationIsInt(IOperand operand) : base(OperandType.IsInt, operand)
        {
        }

        public override bool GetBoolValue()
        {
            return ExpressionFactory.IsInt(Operand.GetValue());
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.IsIntFormat, Operand.ToFormattedString(format));
        }
    }
}
