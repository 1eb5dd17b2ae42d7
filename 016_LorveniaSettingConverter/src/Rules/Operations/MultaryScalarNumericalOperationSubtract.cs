/*
 * Subtracts every later scalar operand from the first one, left to right, giving an int or a
 * double result. Operands are read through the shared operandsUnit, so the subtraction happens in
 * one common unit. The inherited GetValue overloads format GetDoubleValue, so the text form is
 * always the double result. ToFormattedString joins the formatted operands with a spaced minus
 * sign.
 */
using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Represents a scalar subtract operation from multiary operands with numerical value as result.
    /// </summary>
    internal class MultaryScalarNumericalOperationSubtract : MultaryScalarNumericalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operands">Operands.</param>
        public MultaryScalarNumericalOperationSubtract(IEnumerable<IOperand> operands)
            : base(OperandType.Subtract, operands)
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
            // The first operand seeds the result and keeps its sign, so operand order changes the
            // answer.
            var result = operand.GetIntValue(operandsUnit);
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                // Example: operands 10, 3 and 2 give 10 minus 3 = 7, then 7 minus 2 = 5.
                result -= operand.GetIntValue(operandsUnit);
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
            // This is the same left fold in double arithmetic; for example, 5.5 and 0.5 give 5.
            var result = operand.GetDoubleValue(operandsUnit);
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                result -= operand.GetDoubleValue(operandsUnit);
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
            var subtract = string.Format(Globals.InternalFormatProvider, RuleConsts.OperatorWithSpacesFormat, "-");
            // Operands are rendered in their stored order, matching the order in which they are
            // subtracted above.
            return string.Format(Globals.InternalFormatProvider, RuleConsts.MultaryOperationWithoutNameFormat, string.Join(subtract, operands.Select(x => x.ToFormattedString(format))));
        }

        #endregion Public methods
    };
}
