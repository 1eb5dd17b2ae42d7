using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// The value of the first operand read in the unit of the second; the result carries that unit.
    /// </summary>
    internal class BinaryScalarNumericalOperationToUnit : BinaryScalarAbstractOperation
    {
        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        public BinaryScalarNumericalOperationToUnit(IOperand operand1, IOperand operand2) : base(OperandType.ToUnit, operand1, operand2)
        {
            if (!(operand1 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Unit);
            }
        }

        public override double GetDoubleValue()
        {
            return Operand1.GetDoubleValue(Unit);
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
            string operationFormat = string.Format(Globals.InternalFormatProvider, RuleConsts.BinaryOperationFormat, RuleConsts.ToUnit);
            return string.Format(Globals.InternalFormatProvider, operationFormat, Operand1.ToFormattedString(format), operands[1].ToFormattedString(format));
        }
    }
}
