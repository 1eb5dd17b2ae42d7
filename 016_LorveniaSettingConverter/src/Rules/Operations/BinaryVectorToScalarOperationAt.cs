using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// The item of the vector at the given zero-based index.
    /// </summary>
    internal class BinaryVectorToScalarOperationAt : BinaryScalarAbstractOperation
    {
        protected IVectorOperand Operand1 => operands[0] as IVectorOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        public BinaryVectorToScalarOperationAt(IOperand operand1, IOperand operand2) : base(OperandType.AtIndex, operand1, operand2)
        {
            if (!(operand1 is IVectorOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Vector, OperandResultType.Scalar);
            }
        }

        public override string GetValue()
        {
            return Operand1.GetValue(Operand2.GetIntValue());
        }

        public override string GetValue(IUnit unit)
        {
            var value = GetValue();
            if (ExpressionFactory.IsDouble(value))
            {
                value = GetDoubleValue(unit).ToString(Globals.InternalFormatProvider);
            }
            return value;
        }

        public override int GetIntValue()
        {
            return ExpressionFactory.ConvertToInt(GetValue());
        }

        public override uint GetUIntValue()
        {
            return ExpressionFactory.ConvertToUInt(GetValue());
        }

        public override double GetDoubleValue()
        {
            return ExpressionFactory.ConvertToDouble(GetValue());
        }

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.AtIndexFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }
    }
}
