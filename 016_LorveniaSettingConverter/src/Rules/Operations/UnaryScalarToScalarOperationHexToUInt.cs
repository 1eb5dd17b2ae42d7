using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// The text read as a number in base 16, given back in decimal.
    /// </summary>
    internal class UnaryScalarToScalarOperationHexToUInt : UnaryScalarToScalarAbstractOperation
    {
        public UnaryScalarToScalarOperationHexToUInt(IOperand operand) : base(OperandType.HexToUInt, operand)
        {
        }

        public override string GetValue()
        {
            return ExpressionFactory.ConvertToUInt(Operand.GetValue(), 16).ToString(Globals.InternalFormatProvider);
        }

        public override string GetValue(IUnit unit)
        {
            return GetValue();
        }

        public override int GetIntValue()
        {
            return (int)ExpressionFactory.ConvertToUInt(Operand.GetValue(), 16);
        }

        public override uint GetUIntValue()
        {
            return (uint)ExpressionFactory.ConvertToUInt(Operand.GetValue(), 16);
        }

        public override double GetDoubleValue()
        {
            return ExpressionFactory.ConvertToUInt(Operand.GetValue(), 16);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.HexToUIntFormat, Operand.ToFormattedString(format));
        }
    }
}
