using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// True when the given bit of the value is set.
    /// </summary>
    internal class BinaryBoolScalarBitOperationTestBit : BinaryBoolScalarAbstractOperation
    {
        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        public BinaryBoolScalarBitOperationTestBit(IOperand operand1, IOperand operand2) : base(OperandType.TestBit, operand1, operand2)
        {
            if (!(operand1 is IScalarOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }

        public override bool GetBoolValue()
        {
            return ExpressionFactory.TestBit(Operand1.GetValue(), Operand2.GetIntValue());
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.TestBitFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }
    }
}
