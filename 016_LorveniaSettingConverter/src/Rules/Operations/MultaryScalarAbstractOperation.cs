using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// multary Scalar Abstract Operation
    /// </summary>
    public abstract class MultaryScalarAbstractOperation : MultaryAbstractOperation, IScalarOperand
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
        /// <param name="operands">Operands</param>
        /// <exception cref="ArgumentException"/>
        /// <exception cref="ExpressionException/">
        protected MultaryScalarAbstractOperation(OperandType type, IEnumerable<IOperand> operands) : base(OperandResultType.Scalar, type, operands)
        {
            // Every operand must be scalar. This lets GetTypedOperand cast with as and not check
            // for null afterwards.
            foreach (var operand in operands)
            {
                if (!(operand is IScalarOperand))
                {
                    // The expected-type list has one Scalar entry per operand, so the message
                    // shows how many operands there are. For example, four operands give four
                    // Scalar entries.
                    var types = Enumerable.Repeat(OperandResultType.Scalar, operands.Count());
                    // The constructor stops at the first operand that is not scalar. Operands
                    // after it are not checked.
                    throw NewInvalidOperandTypeException(types);
                }
            }
        }
        /// <summary>
        /// Set Value
        /// </summary>
        /// <param name="value">string value</param>
        /// <returns>the value has been set</returns>
        /// <exception cref="ArgumentNullException"/>
        /// <exception cref="ExpressionException/">
        public virtual bool SetValue(string value)
        {
            // Results of multary operations are computed and never assigned, so setting one always
            // throws unless a subclass overrides this.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(MultaryScalarAbstractOperation), nameof(SetValue)));
        }
        /// <summary>
        /// Get int Value
        /// </summary>
        /// <returns>int Value</returns>
        /// <exception cref="ExpressionException/">
        public virtual int GetIntValue()
        {
            // The int result must come from a subclass, such as the min and max functions. Without
            // an override, the unit overload below throws as well.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(MultaryScalarAbstractOperation), nameof(GetIntValue)));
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
            // The multiplier converts the computed value into the requested unit. A multiplier of
            // 1 skips the multiply completely.
            var multiplier = Unit.GetMultiplier(unit);
            if (multiplier != 1)
            {
                // The cast truncates, so 9 with a multiplier of 0.25 gives 2. A product beyond the
                // int range gives an undefined result unless the code is run in a checked context.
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
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(MultaryScalarAbstractOperation), nameof(GetUIntValue)));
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
                // The fraction is dropped here as well, so 3 with a multiplier of 0.5 gives 1.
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
            // The double result also has to be supplied by a subclass. The base always throws.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(MultaryScalarAbstractOperation), nameof(GetDoubleValue)));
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
                // The double path keeps fractions, so 3 with a multiplier of 0.5 gives 1.5,
                // whereas the int and uint paths give 1.
                value *= multiplier;
            }
            return value;
        }

        /// <summary>
        /// This returns null only if the operand is not scalar. The constructor check rules that
        /// out for the operands it was given.
        /// </summary>
        protected IScalarOperand GetTypedOperand(int index) => GetOperand(index) as IScalarOperand;
    }
}
