using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Represents a scalar divide operation from multary operands with numerical value as result.
    /// </summary>
    internal class MultaryScalarNumericalOperationDivide : MultaryScalarNumericalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operands">Operands.</param>
        public MultaryScalarNumericalOperationDivide(IEnumerable<IOperand> operands)
            : base(OperandType.Divide, operands)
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
            // Operand 0 is the dividend and each later operand divides the running result, left to
            // right: 100 / 5 / 2 gives 10.
            var operand = GetTypedOperand(0);
            // Unlike addition and subtraction, operands are read without the shared unit, so no
            // unit conversion happens here.
            var result = operand.GetIntValue();
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                // Integer division truncates toward zero, so 7 / 2 gives 3; a zero divisor throws
                // DivideByZeroException.
                result /= operand.GetIntValue();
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
            // Operand 0 is required; an empty operand list fails here.
            var result = operand.GetDoubleValue();
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                // Double division by zero does not throw; it gives infinity, or NaN for 0 / 0.
                result /= operand.GetDoubleValue();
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
            var divide = string.Format(Globals.InternalFormatProvider, RuleConsts.OperatorWithSpacesFormat, "/");
            // Renders as A / B / C in the multary wrapper format, matching the left-to-right
            // evaluation order.
            return string.Format(Globals.InternalFormatProvider, RuleConsts.MultaryOperationWithoutNameFormat, string.Join(divide, operands.Select(x => x.ToFormattedString(format))));
        }

        #endregion Public methods
    };
}
