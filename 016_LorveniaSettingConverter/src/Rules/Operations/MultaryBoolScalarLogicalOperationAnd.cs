using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Represents a scalar And operation from multiary operands with logical value as result.
    /// </summary>
    internal class MultaryBoolScalarLogicalOperationAnd : MultaryBoolScalarLogicalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operands">Operands.</param>
        public MultaryBoolScalarLogicalOperationAnd(IEnumerable<IOperand> operands)
            : base(OperandType.And, operands)
        {
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return a bool value.
        /// </summary>
        /// <returns>bool value.</returns>
        public override bool GetBoolValue()
        {
            // Operand 0 is read unconditionally, so an operation with no operands fails here
            // rather than returning true.
            var operand = GetTypedOperand(0);
            var result = operand.GetBoolValue();
            int count = GetOperandCount();
            for (var index = 1; index < count; index++)
            {
                // Short-circuit: once a false operand is found, later operands are never
                // evaluated, so a later missing setting does not raise its not-found error.
                if (!result)
                {
                    break;
                }

                operand = GetTypedOperand(index);
                // The check above already ensures result is true here, so this is the value of the
                // current operand.
                result = result && operand.GetBoolValue();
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
            var and = string.Format(Globals.InternalFormatProvider, RuleConsts.OperatorWithSpacesFormat, "and");
            // Operands are joined with " and " and wrapped in the multary format, for example
            // three operands give A and B and C.
            return string.Format(Globals.InternalFormatProvider, RuleConsts.MultaryOperationWithoutNameFormat, string.Join(and, operands.Select(x => x.ToFormattedString(format))));
        }

        #endregion Public methods
    };
}
