using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     At operation with a MAP value.
    /// </summary>
    internal class BinaryMapToScalarOperationAt : BinaryMapToScalarAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operand1">First operand.</param>
        /// <param name="operand2">Second operand.</param>
        public BinaryMapToScalarOperationAt(IOperand operand1, IOperand operand2)
            : base(OperandType.AtKey, operand1, operand2)
        {
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return the result string (calculate result).
        /// </summary>
        /// <returns>Result string.</returns>
        public override string GetValue()
        {
            // The second operand is evaluated as text and used as the map key; the first operand
            // does the lookup.
            var value2 = Operand2.GetValue();
            // A key missing from a map value operand yields null rather than an error.
            return Operand1.GetValue(value2);
        }

        /// <summary>
        ///     Return the result string (calculate result).
        /// </summary>
        /// <param name="unit">Value's unit.</param>
        /// <returns>Result string.</returns>
        public override string GetValue(IUnit unit)
        {
            // The raw looked-up text is tested as int, then uint, then double; the first match
            // decides the conversion, so "5" is treated as int, not double.
            var value = GetValue();
            if (ExpressionFactory.IsInt(value))
            {
                // Numeric values are re-read in the requested unit and formatted with the internal
                // provider; non-numeric text is returned as looked up.
                value = GetIntValue(unit).ToString(Globals.InternalFormatProvider);
            }
            else if (ExpressionFactory.IsUInt(value))
            {
                value = GetUIntValue(unit).ToString(Globals.InternalFormatProvider);
            }
            else if (ExpressionFactory.IsDouble(value))
            {
                value = GetDoubleValue(unit).ToString(Globals.InternalFormatProvider);
            }

            return value;
        }

        /// <summary>
        ///     Return the looked-up value as int.
        /// </summary>
        /// <returns>int Value.</returns>
        public override int GetIntValue()
        {
            return ExpressionFactory.ConvertToInt(GetValue());
        }

        /// <summary>
        ///     Return the looked-up value as uint.
        /// </summary>
        /// <returns>uint Value.</returns>
        public override uint GetUIntValue()
        {
            return ExpressionFactory.ConvertToUInt(GetValue());
        }

        /// <summary>
        ///     Return the looked-up value as double.
        /// </summary>
        /// <returns>double Value.</returns>
        public override double GetDoubleValue()
        {
            return ExpressionFactory.ConvertToDouble(GetValue());
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.AtKeyFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion Public methods
    };
}
