using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarNumericalOperationNegate : UnaryScalarNumericalAbstractOperation
    {
        public UnaryScalarNumericalOperationNegate(IOperand operand) : base(OperandType.Negate, operand)
        {
        }

        public override double GetDoubleValue()
        {
            double v = Operand.GetDoubleValue();
            return -v;
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.NegateFormat, Operand.ToFormattedString(format));
        }
    }
}
