using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// One subcondition of a rule condition: true when its operand is.
    /// </summary>
    public class RuleSubconditionExpression : UnaryBoolScalarLogicalAbstractOperation
    {
        public RuleSubconditionExpression(IOperand operand)
            : base(OperandType.Subcondition, operand)
        {
        }

        public override bool GetBoolValue()
        {
            return Operand.GetBoolValue();
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.SubconditionFormat, Operand.ToFormattedString(format));
        }
    }
}
