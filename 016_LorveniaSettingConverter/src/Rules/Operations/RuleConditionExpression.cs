using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Condition expression.
    /// </summary>
    public class RuleConditionExpression : UnaryBoolScalarLogicalAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="operand">Operand.</param>
        public RuleConditionExpression(IOperand operand)
            : base(OperandType.Condition, operand)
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
            // A condition is the plain boolean value of its single operand, with no extra logic.
            return Operand.GetBoolValue();
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            // The condition renders as its operand alone, so it adds no text of its own to the
            // rule's display.
            return Operand.ToFormattedString(format);
        }

        #endregion Public methods
    }
}
