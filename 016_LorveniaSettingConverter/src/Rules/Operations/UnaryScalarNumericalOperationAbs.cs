using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarNumericalOperationAbs : UnaryScalarNumericalAbstractOperation
    {
        public UnaryScalarNumericalOperationAbs(IOperand operand) : base(OperandType.Abs, operand)
        {
        }

        public override double GetDoubleValue()
        {
            double v = Operand.GetDoubleValue();
            return Math.Abs(v);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.AbsFormat, Operand.ToFormattedString(format));
        }
    }
}
