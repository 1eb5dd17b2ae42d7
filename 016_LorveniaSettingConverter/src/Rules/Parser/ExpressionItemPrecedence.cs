/*
 * Binding strength of expression items, where a higher number binds tighter, so two items compare
 * by their integer values. For example, in a + b * c the multiplicative level 7 beats the additive
 * level 6, so b * c groups first.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Rules.Parser
{
    public enum ExpressionItemPrecedence
    {
        None = 0,
        /// <summary>
        /// Ranks just above None, so the operand separator binds loosest and splits arguments only
        /// after everything else has grouped.
        /// </summary>
        OperationOperandSeparator = 1,
        ConditionalOrOperator = 2,              // OR (Weakest)
        ConditionalAndOperator = 3,             // AND
        EqualityOperators = 4,                  // ==, !=
        RelationalOperators = 5,                // <, <=, >, >=
        AdditiveOperators = 6,                  // +, -
        MultiplicativeOperators = 7,            // *, /, %
        UnaryOperators = 8,                     // !, +, -
        Operands = 9,                           // Value, Unit, Variable, Operation
        Parentheses = 10                        // (Expression)
    }
}
