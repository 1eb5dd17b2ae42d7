using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// The text read as a number in base 2, given back in decimal.
    /// </summary>
    internal class UnaryScalarToScalarOperationBinToInt : UnaryScalarToScalarAbstractOperation
    {
        public UnaryScalarToScalarOperationBinToInt(IOperand operand) : base(OperandType.BinToInt, operand)
        {
        }

        public override string GetValue()
        {
            return ExpressionFactory.ConvertToInt(Operand.GetValue(), 2).ToString(Globals.InternalFormatProvider);
        }

        public override string GetValue(IUnit unit)
        {
            return GetValue();
        }

        public override int GetIntValue()
        {
            return (int)ExpressionFactory.ConvertToInt(Operand.GetValue(), 2);
        }

        public override uint GetUIntValue()
        {
            return (uint)ExpressionFactory.ConvertToInt(Operand.GetValue(), 2);
        }

        public override double GetDoubleValue()
        {
            return ExpressionFactory.ConvertToInt(Operand.GetValue(), 2);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.BinToIntFormat, Operand.ToFormattedString(format));
        }
    }
}
