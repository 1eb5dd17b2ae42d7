using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// The first operand raised to the power of the second; the result keeps the first one's unit.
    /// </summary>
    internal class BinaryScalarNumericalOperationPow : BinaryScalarAbstractOperation
    {
        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        public BinaryScalarNumericalOperationPow(IOperand operand1, IOperand operand2) : base(OperandType.Pow, operand1, operand2)
        {
            if (!(operand1 is IScalarOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }

        public override double GetDoubleValue()
        {
            return Math.Pow(Operand1.GetDoubleValue(), Operand2.GetDoubleValue());
        }

        public override string GetValue()
        {
            return GetDoubleValue().ToString(Globals.InternalFormatProvider);
        }

        public override string GetValue(IUnit unit)
        {
            return GetDoubleValue(unit).ToString(Globals.InternalFormatProvider);
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.PowFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }
    }
}
