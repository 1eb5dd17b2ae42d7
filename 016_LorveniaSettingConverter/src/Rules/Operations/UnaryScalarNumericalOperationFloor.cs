using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryScalarNumericalOperationFloor : UnaryScalarNumericalAbstractOperation
    {
        public UnaryScalarNumericalOperationFloor(IOperand operand) : base(OperandType.Floor, operand)
        {
        }

        public override double GetDoubleValue()
        {
            double v = Operand.GetDoubleValue();
            return Math.Floor(v);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.FloorFormat, Operand.ToFormattedString(format));
        }
    }
}
