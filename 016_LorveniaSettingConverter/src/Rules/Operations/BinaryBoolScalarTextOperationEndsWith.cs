using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// A class providing methods to act on two strings, returning statuses frmo the result of the <see cref="string.EndsWith(string)"/> method application.
    /// </summary>
    /// <seealso cref="BinaryBoolScalarTextAbstractOperation" />
    public class BinaryBoolScalarTextOperationEndsWith : BinaryBoolScalarTextAbstractOperation
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryBoolScalarTextOperationEndsWith"/> class.
        /// </summary>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        public BinaryBoolScalarTextOperationEndsWith(IOperand operand1, IOperand operand2)
            : base(OperandType.EndsWith, operand1, operand2)
        {
        }

        #endregion Constructors

        #region IBoolScalarOperand methods

        /// <summary>
        /// Uses the culture-sensitive string.EndsWith(string). An empty second operand always gives
        /// true.
        /// </summary>
        public override bool GetBoolValue()
        {
            string value1 = Operand1.GetValue();
            string value2 = Operand2.GetValue();

            // Case and culture rules of the current culture apply, so the result can differ
            // between machines for non-ASCII text.
            return value1.EndsWith(value2);
        }

        #endregion IBoolScalarOperand methods

        #region IOperand methods

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.EndsWithFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion IOperand methods
    }
}
