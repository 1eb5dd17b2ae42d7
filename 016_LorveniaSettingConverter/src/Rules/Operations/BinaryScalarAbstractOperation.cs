using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// binary Scalar Abstract Operation
    /// </summary>
    public abstract class BinaryScalarAbstractOperation : BinaryAbstractOperation, IScalarOperand
    {
        /// <summary>
        /// Get Value
        /// </summary>
        /// <returns>string Value</returns>
        /// <exception cref="ExpressionException/">
        public abstract string GetValue();
        /// <summary>
        /// Get Value
        /// </summary>
        /// <param name="unit">unit</param>
        /// <returns>string Value</returns>
        /// <exception cref="ExpressionException/">
        public abstract string GetValue(IUnit unit);
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="type">type</param>
        /// <param name="operand1">1st Operand</param>
        /// <param name="operand2">2nd Operand</param>
        /// <exception cref="ArgumentNullException"/>
        /// <exception cref="ExpressionException/">
        protected BinaryScalarAbstractOperation(OperandType type, IOperand operand1, IOperand operand2) : base(OperandResultType.Scalar, type, operand1, operand2) { }
        /// <summary>
        /// Set Value
        /// </summary>
        /// <param name="value">string value</param>
        /// <returns>the value has been set</returns>
        /// <exception cref="ArgumentNullException"/>
        /// <exception cref="ExpressionException/">
        public virtual bool SetValue(string value)
        {
            // Every scalar operation is read-only by default, so assigning to it throws unless a
            // subclass overrides this.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryScalarAbstractOperation), nameof(SetValue)));
        }
        /// <summary>
        /// Get int Value
        /// </summary>
        /// <returns>int Value</returns>
        /// <exception cref="ExpressionException/">
        public virtual int GetIntValue()
        {
            // The base has no integer result. A subclass that yields integers must override this,
            // or the unit-scaled overload below throws too.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryScalarAbstractOperation), nameof(GetIntValue)));
        }
        /// <summary>
        /// Get int Value
        /// </summary>
        /// <param name="unit">unit</param>
        /// <returns>int Value</returns>
        /// <exception cref="ExpressionException/">
        public int GetIntValue(IUnit unit)
        {
            var value = GetIntValue();
            // Scaling is applied after the unscaled value is computed. A multiplier of exactly 1
            // leaves the value untouched.
            var multiplier = Unit.GetMultiplier(unit);
            if (multiplier != 1)
            {
                // The product is truncated toward zero by the cast, so a value of 7 with a
                // multiplier of 0.5 yields 3, not 4.
                value = (int)(value * multiplier);
            }
            return value;
        }
        /// <summary>
        /// Get uint Value
        /// </summary>
        /// <returns>uint Value</returns>
        /// <exception cref="ExpressionException/">
        public virtual uint GetUIntValue()
        {
            // The unsigned read throws here until a subclass supplies it. The unit overload below
            // depends on that override.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryScalarAbstractOperation), nameof(GetUIntValue)));
        }
        /// <summary>
        /// Get uint Value
        /// </summary>
        /// <param name="unit">unit</param>
        /// <returns>uint Value</returns>
        /// <exception cref="ExpressionException/">
        public uint GetUIntValue(IUnit unit)
        {
            var value = GetUIntValue();
            var multiplier = Unit.GetMultiplier(unit);
            if (multiplier != 1)
            {
                // The cast drops any fraction, so 5 scaled by 0.1 gives 0. A negative multiplier
                // gives a product that cannot be held as uint.
                value = (uint)(value * multiplier);
            }
            return value;
        }
        /// <summary>
        /// Get double Value
        /// </summary>
        /// <returns>double Value</returns>
        /// <exception cref="ExpressionException/">
        public virtual double GetDoubleValue()
        {
            // The base has no floating result. Subclasses that produce decimals override this.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryScalarAbstractOperation), nameof(GetDoubleValue)));
        }
        /// <summary>
        /// Get double Value
        /// </summary>
        /// <param name="unit">unit</param>
        /// <returns>double Value</returns>
        /// <exception cref="ExpressionException/">
        public double GetDoubleValue(IUnit unit)
        {
            var value = GetDoubleValue();
            var multiplier = Unit.GetMultiplier(unit);
            if (multiplier != 1)
            {
                // No rounding is done here, so a double keeps the fractional part that the int and
                // uint paths lose.
                value *= multiplier;
            }
            return value;
        }
    }
}
