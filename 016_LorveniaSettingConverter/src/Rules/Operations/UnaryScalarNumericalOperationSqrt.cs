using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarNumericalOperationSqrt : UnaryScalarNumericalAbstractOperation
    {
        public UnaryScalarNumericalOperationSqrt(IOperand operand) : base(OperandType.Sqrt, operand)
        {
        }

        public override double GetDoubleValue()
        {
            double v = Operand.GetDoubleValue();
            return Math.Sqrt(v);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.SqrtFormat, Operand.ToFormattedString(format));
        }
    }
}
