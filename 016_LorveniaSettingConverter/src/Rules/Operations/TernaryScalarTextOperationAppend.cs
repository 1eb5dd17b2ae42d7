using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// append(text, item, separator): the item added at the end of the text, with the separator
    /// between them when the text is not empty.
    /// </summary>
    internal class TernaryScalarTextOperationAppend : TernaryScalarAbstractOperation
    {
        public TernaryScalarTextOperationAppend(IOperand operand1, IOperand operand2, IOperand operand3) : base(OperandType.Append, operand1, operand2, operand3)
        {
        }

        public override string GetValue()
        {
            string text = Operand1.GetValue();
            string item = Operand2.GetValue();
            return string.IsNullOrEmpty(text) ? item : text + Operand3.GetValue() + item;
        }

        public override string GetValue(IUnit unit)
        {
            return GetValue();
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.AppendFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format), Operand3.ToFormattedString(format));
        }
    }
}
