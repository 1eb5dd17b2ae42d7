using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Operation on one scalar operand, with a scalar result. By default every value is the
    /// operand's own; subclasses compute theirs.
    /// </summary>
    public abstract class UnaryScalarToScalarAbstractOperation : UnaryAbstractOperation, IScalarOperand
    {
        protected IScalarOperand Operand => operands[0] as IScalarOperand;

        protected UnaryScalarToScalarAbstractOperation(OperandType type, IOperand operand) : base(OperandResultType.Scalar, type, operand)
        {
            if (!(operand is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar);
            }
        }

        public virtual string GetValue()
        {
            return Operand.GetValue();
        }

        public virtual string GetValue(IUnit unit)
        {
            return Operand.GetValue(unit);
        }

        public virtual bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(UnaryScalarToScalarAbstractOperation), nameof(SetValue)));
        }

        public virtual int GetIntValue()
        {
            return Operand.GetIntValue();
        }

        public int GetIntValue(IUnit unit)
        {
            var value = GetIntValue();
            var multiplier = Unit.GetMultiplier(unit);
            if (multiplier != 1)
            {
                value = (int)(value * multiplier);
            }
            return value;
        }

        public virtual uint GetUIntValue()
        {
            return Operand.GetUIntValue();
        }

        public uint GetUIntValue(IUnit unit)
        {
            var value = GetUIntValue();
            var multiplier = Unit.GetMultiplier(unit);
            if (multiplier != 1)
            {
                value = (uint)(value * multiplier);
            }
            return value;
        }

        public virtual double GetDoubleValue()
        {
            return Operand.GetDoubleValue();
        }

        public double GetDoubleValue(IUnit unit)
        {
            var value = GetDoubleValue();
            var multiplier = Unit.GetMultiplier(unit);
            if (multiplier != 1)
            {
                value *= multiplier;
            }
            return value;
        }
    }
}
