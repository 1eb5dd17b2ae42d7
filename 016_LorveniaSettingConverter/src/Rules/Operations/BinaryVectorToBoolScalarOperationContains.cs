using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// True when the vector holds the scalar's text.
    /// </summary>
    internal class BinaryVectorToBoolScalarOperationContains : BinaryBoolScalarAbstractOperation
    {
        protected IVectorOperand Operand1 => operands[0] as IVectorOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        public BinaryVectorToBoolScalarOperationContains(IOperand operand1, IOperand operand2) : base(OperandType.Contains, operand1, operand2)
        {
            if (!(operand1 is IVectorOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Vector, OperandResultType.Scalar);
            }
        }

        public override bool GetBoolValue()
        {
            return Operand1.Contains(Operand2.GetValue());
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.ContainsFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }
    }
}
