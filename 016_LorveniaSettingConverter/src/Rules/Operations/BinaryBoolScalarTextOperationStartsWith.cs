using System;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    using Lorvenia.SettingConverter.Consts;
    using Lorvenia.SettingConverter.Interface.Rules.Operands;
    using Lorvenia.SettingConverter.Rules.Consts;

    /// <summary>
    /// A class providing methods to act on two strings, returning statuses frmo the result of the <see cref="string.StartsWith(string)"/> method application.
    /// </summary>
    /// <seealso cref="BinaryBoolScalarTextAbstractOperation" />
    public class BinaryBoolScalarTextOperationStartsWith : BinaryBoolScalarTextAbstractOperation
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryBoolScalarTextOperationStartsWith"/> class.
        /// </summary>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        public BinaryBoolScalarTextOperationStartsWith(IOperand operand1, IOperand operand2)
            : base(OperandType.StartsWith, operand1, operand2)
        {
        }

        #endregion Constructors

        #region IBoolScalarOperand methods

        /// <summary>
        /// Uses the culture-sensitive string.StartsWith(string). An empty second operand always
        /// gives true.
        /// </summary>
        public override bool GetBoolValue()
        {
            string value1 = Operand1.GetValue();
            string value2 = Operand2.GetValue();

            // Comparison follows the current culture, so "abc" starts with "" and "ab", but case
            // still matters.
            return value1.StartsWith(value2);
        }

        #endregion IBoolScalarOperand methods

        #region IOperand methods

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.StartsWithFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion IOperand methods
    }
}
