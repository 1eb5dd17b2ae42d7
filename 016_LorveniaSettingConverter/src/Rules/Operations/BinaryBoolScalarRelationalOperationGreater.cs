using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Greater operation.
    /// </summary>
    internal class BinaryBoolScalarRelationalOperationGreater : BinaryBoolScalarRelationalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operand1">First operand.</param>
        /// <param name="operand2">Second operand.</param>
        public BinaryBoolScalarRelationalOperationGreater(IOperand operand1, IOperand operand2)
            : base(OperandType.GreaterThan, operand1, operand2)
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
            // Both operands are read as text first; the string comparison stands unless both
            // values qualify for the numeric path below.
            string value1 = Operand1.GetValue();
            string value2 = Operand2.GetValue();

            // Compare using strings first otherwise "0.23" will be lower than "200.2;"
            bool greaterThan = string.Compare(value1, value2, System.StringComparison.InvariantCulture) > 0;
            // The numeric path is skipped for string and boolean scalar operands, so those
            // always compare as text under the invariant culture.
            if (UseNumericComparison && ExpressionFactory.IsDouble(value1) && ExpressionFactory.IsDouble(value2))
            {
                // Both values are converted into the shared operands unit, so a value in one unit
                // is compared with the other on the same scale.
                var value1Double = Operand1.GetDoubleValue(operandsUnit);
                var value2Double = Operand2.GetDoubleValue(operandsUnit);
                greaterThan = value1Double > value2Double;
            }

            // Equal texts or equal numbers give false here, unlike the greater-or-equal operation.
            return greaterThan;
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.GreaterThanFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion Public methods
    };
}
