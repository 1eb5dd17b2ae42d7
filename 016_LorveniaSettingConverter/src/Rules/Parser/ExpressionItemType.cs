/*
 * Gives each kind of expression token its own bit and, for each kind, a mask of the kinds allowed
 * directly before it. Kind P may precede kind X when (P & XPredecessors) != 0. None is 0x0001
 * rather than 0, so it can take part in these masks. It appears in the masks of kinds that may
 * open an expression and is absent from those of binary operators, so a binary operator cannot
 * come first.
 */
#region ========================================================================= USING =====================================
using System;
#endregion

namespace Lorvenia.SettingConverter.Rules.Parser
{
    [Flags]
    public enum ExpressionItemType
    {
        /// <summary>
        /// A zero value would never pass the (P &amp; mask) != 0 test, so None has its own bit.
        /// </summary>
        None = 0x0001,
        NullValue = 0x0002,
        BoolValue = 0x0004,
        NumericValue = 0x0008,
        StringValue = 0x0010,
        Unit = 0x0020,
        Variable = 0x0040,
        Operation = 0x0080,
        OperationSeparator = 0x0100,        // ;
        UnaryOperator = 0x0200,
        ConditionalOrOperator = 0x0400,     // ||
        ConditionalAndOperator = 0x0800,    // &&
        EqualityOperator = 0x1000,          // ==, !=
        RelationalOperator = 0x2000,        // <, <=, >, >=
        AdditiveOperator = 0x4000,          // +, -
        MultiplicativeOperator = 0x8000,    // *, /
        OpeningParenthesis = 0x10000,       // (
        ClosingParenthesis = 0x20000,       // )
        Unrecognized = 0x40000,

        /// <summary>
        /// Allows every kind except NullValue and Unrecognized.
        /// </summary>
        NonePredecessors = None | BoolValue | NumericValue | StringValue | Unit | Variable | Operation | OperationSeparator | UnaryOperator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | RelationalOperator | AdditiveOperator | MultiplicativeOperator | OpeningParenthesis | ClosingParenthesis,
        /// <summary>
        /// A null value may only follow None.
        /// </summary>
        NullValuePredecessors = None,
        /// <summary>
        /// Unary, equality, relational and arithmetic operators are absent, so "x == true" and
        /// "!true" fail this mask.
        /// </summary>
        BoolValuePredecessors = None | Operation | OperationSeparator | ConditionalOrOperator | ConditionalAndOperator | OpeningParenthesis,
        /// <summary>
        /// A number may follow every operator, including a unary one, so "-5" and "a * -5" pass.
        /// </summary>
        NumericValuePredecessors = None | Operation | OperationSeparator | UnaryOperator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | RelationalOperator | AdditiveOperator | MultiplicativeOperator | OpeningParenthesis,
        /// <summary>
        /// A string may follow == or != but no relational, arithmetic or unary operator, so s ==
        /// "a" passes and s + "a" fails.
        /// </summary>
        StringValuePredecessors = None | Operation | OperationSeparator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | OpeningParenthesis,
        /// <summary>
        /// A unit must directly follow a number or a variable, as in 5 ms; a unit after ")" or
        /// after another unit fails.
        /// </summary>
        UnitPredecessors = NumericValue | Variable,
        VariablePredecessors = None | Operation | OperationSeparator | UnaryOperator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | RelationalOperator | AdditiveOperator | MultiplicativeOperator | OpeningParenthesis,
        OperationPredecessors = None | Operation | OperationSeparator | UnaryOperator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | RelationalOperator | AdditiveOperator | MultiplicativeOperator | OpeningParenthesis,
        OperationSeparatorPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | ClosingParenthesis,
        /// <summary>
        /// Includes UnaryOperator itself, so stacked unary operators such as "--x" pass.
        /// </summary>
        UnaryOperatorPredecessors = None | Operation | OperationSeparator | UnaryOperator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | RelationalOperator | AdditiveOperator | MultiplicativeOperator | OpeningParenthesis,
        /// <summary>
        /// A comparison operator must follow a value, unit, variable or ")".
        /// </summary>
        EqualityOperatorPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | ClosingParenthesis,
        /// <summary>
        /// Every binary operator shares the equality mask's predecessors, because each one needs a
        /// completed left operand or ")".
        /// </summary>
        RelationalOperatorPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | ClosingParenthesis,
        ConditionalOrOperatorPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | ClosingParenthesis,
        ConditionalAndOperatorPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | ClosingParenthesis,
        /// <summary>
        /// A leading "-" has no left operand, so it passes only as a UnaryOperator, whose mask
        /// includes None.
        /// </summary>
        AdditiveOperatorPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | ClosingParenthesis,
        MultiplicativeOperatorPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | ClosingParenthesis,
        /// <summary>
        /// "(" is allowed wherever an operand may start, which lets "((" nest.
        /// </summary>
        OpeningParenthesisPredecessors = None | Operation | OperationSeparator | UnaryOperator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | RelationalOperator | AdditiveOperator | MultiplicativeOperator | OpeningParenthesis,
        /// <summary>
        /// OpeningParenthesis is absent, so "()" fails this mask, while a ")" directly after an
        /// Operation token passes.
        /// </summary>
        ClosingParenthesisPredecessors = BoolValue | NumericValue | StringValue | Unit | Variable | Operation | ClosingParenthesis,
        /// <summary>
        /// Has the same value as NonePredecessors.
        /// </summary>
        UnrecognizedPredecessors = None | BoolValue | NumericValue | StringValue | Unit | Variable | Operation | OperationSeparator | UnaryOperator | ConditionalOrOperator | ConditionalAndOperator | EqualityOperator | RelationalOperator | AdditiveOperator | MultiplicativeOperator | OpeningParenthesis | ClosingParenthesis
    }
}
