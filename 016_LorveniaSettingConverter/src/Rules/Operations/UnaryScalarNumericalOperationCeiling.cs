using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarNumericalOperationCeiling : UnaryScalarNumericalAbstractOperation
    {
        public UnaryScalarNumericalOperationCeiling(IOperand operand) : base(OperandType.Ceiling, operand)
        {
        }

        public override double GetDoubleValue()
        {
            double v = Operand.GetDoubleValue();
            return Math.Ceiling(v);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.CeilingFormat, Operand.ToFormattedString(format));
        }
    }
}
