using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Operation on one bool operand, with a scalar result.
    /// </summary>
    public abstract class UnaryBoolToScalarAbstractOperation : UnaryAbstractOperation, IScalarOperand
    {
        protected IBoolScalarOperand Operand => operands[0] as IBoolScalarOperand;

        protected UnaryBoolToScalarAbstractOperation(OperandType type, IOperand operand) : base(OperandResultType.Scalar, type, operand)
        {
            if (!(operand is IBoolScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.BoolScalar);
            }
        }

        public abstract string GetValue();

        public string GetValue(IUnit unit)
        {
            return GetValue();
        }

        public bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(UnaryBoolToScalarAbstractOperation), nameof(SetValue)));
        }

        public int GetIntValue()
        {
            return Operand.GetBoolValue() ? 1 : 0;
        }

        public int GetIntValue(IUnit unit)
        {
            return GetIntValue();
        }

        public uint GetUIntValue()
        {
            return Operand.GetBoolValue() ? 1u : 0u;
        }

        public uint GetUIntValue(IUnit unit)
        {
            return GetUIntValue();
        }

        public double GetDoubleValue()
        {
            return GetIntValue();
        }

        public double GetDoubleValue(IUnit unit)
        {
            return GetDoubleValue();
        }
    }
}
