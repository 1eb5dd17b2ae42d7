using System;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class BinaryScalarBitOperationClearBit : BinaryScalarAbstractOperation
    {
        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        public BinaryScalarBitOperationClearBit(IOperand operand1, IOperand operand2) : base(OperandType.ClearBit, operand1, operand2)
        {
            if (!(operand1 is IScalarOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }

        public override string GetValue()
        {
            return ExpressionFactory.ClearBit(Operand1.GetValue(), Operand2.GetIntValue());
        }

        public override string GetValue(IUnit unit)
        {
            return GetValue();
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
            return string.Format(Globals.InternalFormatProvider, RuleConsts.ClearBitFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }
    }
}
