using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class UnaryBoolToScalarOperationBoolToInt : UnaryBoolToScalarAbstractOperation
    {
        public UnaryBoolToScalarOperationBoolToInt(IOperand operand) : base(OperandType.BoolToInt, operand)
        {
        }

        public override string GetValue()
        {
            return GetIntValue().ToString(Globals.InternalFormatProvider);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.BoolToIntFormat, Operand.ToFormattedString(format));
        }
    }
}
