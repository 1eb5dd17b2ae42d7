/*
 * Adds any number of scalar operands in order, producing an int or a double sum. Each operand is
 * read through the shared operandsUnit, so all values are added in one common unit. The inherited
 * GetValue overloads format GetDoubleValue, so the text result is always the double sum.
 * ToFormattedString renders the same operands joined by a spaced plus sign.
 */
using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Represents a scalar addition operation from multiary operands with numerical value as result.
    /// </summary>
    internal class MultaryScalarNumericalOperationAdd : MultaryScalarNumericalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operands">Operands.</param>
        public MultaryScalarNumericalOperationAdd(IEnumerable<IOperand> operands)
            : base(OperandType.Add, operands)
        {
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return an integer value.
        /// </summary>
        /// <returns>Integer value.</returns>
        public override int GetIntValue()
        {
            var operand = GetTypedOperand(0);
            // The sum starts from the first operand rather than from zero, so a single operand
            // yields its own value.
            var result = operand.GetIntValue(operandsUnit);
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                // Example: operands 2, 3 and 4 give 2, then 5, then 9.
                result += operand.GetIntValue(operandsUnit);
            }

            return result;
        }

        /// <summary>
        ///     Return a double value.
        /// </summary>
        /// <returns>Double value.</returns>
        public override double GetDoubleValue()
        {
            var operand = GetTypedOperand(0);
            // This follows the same left-to-right fold in double arithmetic, so fractions are
            // kept; for example, 1.5 and 2.25 give 3.75.
            var result = operand.GetDoubleValue(operandsUnit);
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                result += operand.GetDoubleValue(operandsUnit);
            }

            return result;
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            var add = string.Format(Globals.InternalFormatProvider, RuleConsts.OperatorWithSpacesFormat, "+");
            // Each operand formats itself with the same format, so nested operations are rendered
            // before they are joined.
            return string.Format(Globals.InternalFormatProvider, RuleConsts.MultaryOperationWithoutNameFormat, string.Join(add, operands.Select(x => x.ToFormattedString(format))));
        }

        #endregion Public methods
    };
}
