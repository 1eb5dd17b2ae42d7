using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarToBoolScalarOperationIsUInt : UnaryScalarToBoolScalarAbstractOperation
    {
        public UnaryScalarToBoolScalarOperationIsUInt(IOperand operand) : base(OperandType.IsUInt, operand)
        {
        }

        public override bool GetBoolValue()
        {
            return ExpressionFactory.IsUInt(Operand.GetValue());
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.IsUIntFormat, Operand.ToFormattedString(format));
        }
    }
}
