using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Wildcard match of the whole text: '*' stands for any run of characters, '?' for one.
    /// </summary>
    public class BinaryBoolScalarTextOperationMatches : BinaryBoolScalarTextAbstractOperation
    {
        public BinaryBoolScalarTextOperationMatches(IOperand operand1, IOperand operand2) : base(OperandType.Matches, operand1, operand2)
        {
        }

        public override bool GetBoolValue()
        {
            string pattern = "^" + System.Text.RegularExpressions.Regex.Escape(Operand2.GetValue()).Replace("\\*", ".*").Replace("\\?", ".") + "$";
            return System.Text.RegularExpressions.Regex.IsMatch(Operand1.GetValue(), pattern);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.MatchesFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }
    }
}
