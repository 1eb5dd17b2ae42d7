using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Result expression.
    /// </summary>
    internal class RuleResultExpression : UnaryScalarToScalarAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operand">Operand.</param>
        public RuleResultExpression(IOperand operand)
            : base(OperandType.Result, operand)
        {
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            // The result expression renders as its operand alone; evaluation behaviour comes from
            // the unary scalar base.
            return Operand.ToFormattedString(format);
        }

        #endregion Public methods
    };
}
