/*
 * Base for scalar operations that combine three scalar operands. The constructor rejects any
 * operand that is not an IScalarOperand, before a subclass can use the typed accessors. Subclasses
 * must supply both GetValue overloads. The int, uint and double getters throw an
 * ExpressionException unless overridden. Their unit overloads call the plain getter, then scale
 * the result by the multiplier from Unit.GetMultiplier.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;
using System;


namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// A base class for scalar operands that apply an operation on three scalar operands.
    /// </summary>
    public abstract class TernaryScalarAbstractOperation : TernaryAbstractOperation, IScalarOperand
    {
        #region Properties

        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        protected IScalarOperand Operand3 => operands[2] as IScalarOperand;

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="TernaryScalarAbstractOperation"/> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        /// <param name="operand3">The third operand.</param>
        protected TernaryScalarAbstractOperation(OperandType type, IOperand operand1, IOperand operand2, IOperand operand3)
            : base(OperandResultType.Scalar, type, operand1, operand2, operand3)
        {
            // If any one of the three operands fails the check, construction stops, and the
            // exception reports that all three positions expect a scalar.
            if (!(operand1 is IScalarOperand) || !(operand2 is IScalarOperand) || !(operand3 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }

        #endregion Constructors

        #region IScalarOperand methods

        public abstract string GetValue();

        /// <summary>
        /// Throws by default, so the result cannot be assigned unless a subclass overrides this.
        /// </summary>
        public virtual bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(TernaryScalarAbstractOperation), nameof(SetValue)));
        }

        public virtual int GetIntValue()
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(TernaryScalarAbstractOperation), nameof(GetIntValue)));
        }

        /// <summary>
        /// Not virtual: subclasses change only the plain getter, and the unit scaling here follows
        /// whatever it returns.
        /// </summary>
        public int GetIntValue(IUnit unit)
        {
            int result = GetIntValue();

            double modifier = Unit.GetMultiplier(unit);

            // A multiplier of exactly 1.0 leaves the value untouched and skips the double
            // conversion.
            if (modifier != 1.0)
            {
                // The cast truncates toward zero: a value of 3 with a multiplier of 1.5 gives 4.5,
                // which is returned as 4.
                result = (int)(result * modifier);
            }

            return result;
        }

        public virtual uint GetUIntValue()
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(TernaryScalarAbstractOperation), nameof(GetUIntValue)));
        }

        public uint GetUIntValue(IUnit unit)
        {
            uint result = GetUIntValue();

            double modifier = Unit.GetMultiplier(unit);

            if (modifier != 1.0)
            {
                // The same truncation applies here: 5 with a multiplier of 0.3 gives 1.5, which
                // becomes 1.
                result = (uint)(result * modifier);
            }

            return result;
        }

        public virtual double GetDoubleValue()
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(TernaryScalarAbstractOperation), nameof(GetDoubleValue)));
        }

        public double GetDoubleValue(IUnit unit)
        {
            double result = GetDoubleValue();

            double modifier = Unit.GetMultiplier(unit);

            if (modifier != 1.0)
            {
                // No cast is needed, so the fractional part is kept: 2.5 with a multiplier of 0.1
                // gives 0.25.
                result *= modifier;
            }

            return result;
        }

        public abstract string GetValue(IUnit unit);

        #endregion IScalarOperand methods
    }
}
