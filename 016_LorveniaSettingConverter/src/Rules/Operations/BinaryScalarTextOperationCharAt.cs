using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// The character of the text at the given zero-based index.
    /// </summary>
    internal class BinaryScalarTextOperationCharAt : BinaryScalarAbstractOperation
    {
        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        public BinaryScalarTextOperationCharAt(IOperand operand1, IOperand operand2) : base(OperandType.CharAt, operand1, operand2)
        {
            if (!(operand1 is IScalarOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }

        public override string GetValue()
        {
            string text = Operand1.GetValue();
            int index = Operand2.GetIntValue();
            if ((index < 0) || (index >= text.Length))
            {
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, string.Format(Globals.ErrorMessageFormatProvider, Resources.IndexOutOfRange, index, text.Length));
            }
            return text[index].ToString();
        }

        public override string GetValue(IUnit unit)
        {
            return GetValue();
        }

        public override int GetIntValue()
        {
            return ExpressionFactory.ConvertToInt(GetValue());
        }

        public override double GetDoubleValue()
        {
            return ExpressionFactory.ConvertToDouble(GetValue());
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.CharAtFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }
    }
}
