using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryBoolToScalarOperationBoolToUInt : UnaryBoolToScalarAbstractOperation
    {
        public UnaryBoolToScalarOperationBoolToUInt(IOperand operand) : base(OperandType.BoolToUInt, operand)
        {
        }

        public override string GetValue()
        {
            return GetUIntValue().ToString(Globals.InternalFormatProvider);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.BoolToUIntFormat, Operand.ToFormattedString(format));
        }
    }
}
