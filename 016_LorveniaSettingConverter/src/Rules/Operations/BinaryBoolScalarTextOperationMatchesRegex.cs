namespace Lorvenia.SettingConverter.Rules.Operations
{
    using Lorvenia.SettingConverter.Consts;
    using Lorvenia.SettingConverter.Interface.Rules.Operands;
    using Lorvenia.SettingConverter.Rules.Consts;

    /// <summary>
    /// A class providing methods to act on two strings, returning statuses frmo the result of the <see cref="System.Text.RegularExpressions.Regex.IsMatch(string, string)"/> method application.
    /// </summary>
    /// <seealso cref="BinaryBoolScalarTextAbstractOperation" />
    public class BinaryBoolScalarTextOperationMatchesRegex : BinaryBoolScalarTextAbstractOperation
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryBoolScalarTextOperationMatchesRegex"/> class.
        /// </summary>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        public BinaryBoolScalarTextOperationMatchesRegex(IOperand operand1, IOperand operand2)
            : base(OperandType.MatchesRegex, operand1, operand2)
        {
        }

        #endregion Constructors

        #region IBoolScalarOperand methods

        /// <summary>
        /// The second operand is the pattern. The match is unanchored, so "abc" matches "b". An
        /// invalid pattern throws from Regex.IsMatch.
        /// </summary>
        public override bool GetBoolValue()
        {
            string value1 = Operand1.GetValue();
            string value2 = Operand2.GetValue();

            // The static Regex.IsMatch keeps recently used patterns in its cache, so repeated
            // evaluation of the same pattern does not rebuild it every time.
            return System.Text.RegularExpressions.Regex.IsMatch(value1, value2);
        }

        #endregion IBoolScalarOperand methods

        #region IOperand methods

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.MatchesRegexFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion IOperand methods
    }
}
