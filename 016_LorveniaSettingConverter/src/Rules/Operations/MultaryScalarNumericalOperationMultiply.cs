using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Represents a scalar multiplication operation from multary operands with numerical value as result.
    /// </summary>
    internal class MultaryScalarNumericalOperationMultiply : MultaryScalarNumericalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operands">Operands.</param>
        public MultaryScalarNumericalOperationMultiply(IEnumerable<IOperand> operands)
            : base(OperandType.Multiply, operands)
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
            // Operand 0 starts the product; an empty operand list fails here instead of returning
            // one.
            var operand = GetTypedOperand(0);
            // Operands are read without the shared unit, so no unit conversion is applied to the
            // factors.
            var result = operand.GetIntValue();
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                // Unchecked integer multiplication wraps on overflow instead of throwing.
                result *= operand.GetIntValue();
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
            // Example: 2.5, 4 and 0.5 give 5.
            var result = operand.GetDoubleValue();
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                operand = GetTypedOperand(index);
                // Double products beyond range become infinity rather than throwing.
                result *= operand.GetDoubleValue();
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
            var multiply = string.Format(Globals.InternalFormatProvider, RuleConsts.OperatorWithSpacesFormat, "*");
            // Renders as A * B * C inside the multary wrapper format.
            return string.Format(Globals.InternalFormatProvider, RuleConsts.MultaryOperationWithoutNameFormat, string.Join(multiply, operands.Select(x => x.ToFormattedString(format))));
        }

        #endregion Public methods
    };
}
