using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Greater or equal operation.
    /// </summary>
    internal class BinaryBoolScalarRelationalOperationGreaterOrEqual : BinaryBoolScalarRelationalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operand1">First operand.</param>
        /// <param name="operand2">Second operand.</param>
        public BinaryBoolScalarRelationalOperationGreaterOrEqual(IOperand operand1, IOperand operand2)
            : base(OperandType.GreaterThanOrEqual, operand1, operand2)
        {
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return a bool.
        /// </summary>
        /// <returns>bool value</returns>
        public override bool GetBoolValue()
        {
            // Both operands are read as text first; a string comparison is the result unless the
            // numeric path below replaces it.
            var value1 = Operand1.GetValue();
            var value2 = Operand2.GetValue();

            // Compare using strings first otherwise "0.23" will be lower than "200.2;"
            var greaterOrEqual = string.Compare(value1, value2, System.StringComparison.InvariantCulture) >= 0;
            // Numeric comparison runs only when neither operand is a string or boolean scalar and
            // both texts parse as doubles, so "0.23" and "200.2" are compared by size, not by
            // character order.
            if (UseNumericComparison && ExpressionFactory.IsDouble(value1) && ExpressionFactory.IsDouble(value2))
            {
                // Both values are converted into the shared operands unit before comparing, so
                // operands in different units are compared on one scale.
                var value1Double = Operand1.GetDoubleValue(operandsUnit);
                var value2Double = Operand2.GetDoubleValue(operandsUnit);
                greaterOrEqual = value1Double >= value2Double;
            }

            // With text comparison, "9" is greater or equal to "10", because '9' sorts after '1'.
            return greaterOrEqual;
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.GreaterThanOrEqualFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion Public methods
    };
}
