using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Parser
{
	/// <summary>
	/// The items of the expression language, tried in order at the current position. Values are
	/// written as in the rule formats: "text", 10 [kV], var(input/Group/Name/@Value), true, null;
	/// functions by their names, e.g. max(a, b); operators ! - + * / == != &lt; &lt;= &gt; &gt;= and or.
	/// </summary>
	public class ExpressionParserRegex
	{
		#region Private fields

		private readonly List<ExpressionItemPattern> patterns = new List<ExpressionItemPattern>();

		#endregion

		#region Constructors

		public ExpressionParserRegex()
		{
			Add(@"\G\s+", ExpressionItemType.None, ExpressionItemType.NonePredecessors, ExpressionItemPrecedence.None, OperandType.None, 0);
			Add(@"\Gnull\b", ExpressionItemType.NullValue, ExpressionItemType.NullValuePredecessors, ExpressionItemPrecedence.Operands, OperandType.None, 0);
			Add(@"\G(true|false)\b", ExpressionItemType.BoolValue, ExpressionItemType.BoolValuePredecessors, ExpressionItemPrecedence.Operands, OperandType.None, 0);
			Add(@"\G([0-9]+(?:\.[0-9]+)?(?:[eE][+-]?[0-9]+)?)", ExpressionItemType.NumericValue, ExpressionItemType.NumericValuePredecessors, ExpressionItemPrecedence.Operands, OperandType.None, 0);
			Add("\\G\"([^\"]*)\"", ExpressionItemType.StringValue, ExpressionItemType.StringValuePredecessors, ExpressionItemPrecedence.Operands, OperandType.None, 0);
			Add(@"\Gvar\(([^()]+)\)", ExpressionItemType.Variable, ExpressionItemType.VariablePredecessors, ExpressionItemPrecedence.Operands, OperandType.None, 0);
			patterns.Add(new ExpressionItemUnitPattern(null, @"\G\[([^\]]+)\]", ExpressionItemType.Unit, ExpressionItemType.UnitPredecessors, ExpressionItemPrecedence.Operands, ExpressionItemAssociativity.Left, OperandType.None, 0, false));

			foreach (KeyValuePair<string, OperandType> operation in ExpressionFactory.OperationNamesToOperandTypes.Where(x => !ExpressionFactory.ExcludedTypes.Contains(x.Value)))
			{
				patterns.Add(new ExpressionItemPattern(operation.Key, @"\G{0}\s*\(", ExpressionItemType.Operation, ExpressionItemType.OperationPredecessors, ExpressionItemPrecedence.Operands, ExpressionItemAssociativity.Left, operation.Value, 1));
			}

			Add(@"\G,", ExpressionItemType.OperationSeparator, ExpressionItemType.OperationSeparatorPredecessors, ExpressionItemPrecedence.OperationOperandSeparator, OperandType.None, 0);
			Add(@"\G(?:\|\||or\b)", ExpressionItemType.ConditionalOrOperator, ExpressionItemType.ConditionalOrOperatorPredecessors, ExpressionItemPrecedence.ConditionalOrOperator, OperandType.Or, 2);
			Add(@"\G(?:&&|and\b)", ExpressionItemType.ConditionalAndOperator, ExpressionItemType.ConditionalAndOperatorPredecessors, ExpressionItemPrecedence.ConditionalAndOperator, OperandType.And, 2);
			Add(@"\G==", ExpressionItemType.EqualityOperator, ExpressionItemType.EqualityOperatorPredecessors, ExpressionItemPrecedence.EqualityOperators, OperandType.Equal, 2);
			Add(@"\G!=", ExpressionItemType.EqualityOperator, ExpressionItemType.EqualityOperatorPredecessors, ExpressionItemPrecedence.EqualityOperators, OperandType.NotEqual, 2);
			Add(@"\G<=", ExpressionItemType.RelationalOperator, ExpressionItemType.RelationalOperatorPredecessors, ExpressionItemPrecedence.RelationalOperators, OperandType.LessThanOrEqual, 2);
			Add(@"\G<", ExpressionItemType.RelationalOperator, ExpressionItemType.RelationalOperatorPredecessors, ExpressionItemPrecedence.RelationalOperators, OperandType.LessThan, 2);
			Add(@"\G>=", ExpressionItemType.RelationalOperator, ExpressionItemType.RelationalOperatorPredecessors, ExpressionItemPrecedence.RelationalOperators, OperandType.GreaterThanOrEqual, 2);
			Add(@"\G>", ExpressionItemType.RelationalOperator, ExpressionItemType.RelationalOperatorPredecessors, ExpressionItemPrecedence.RelationalOperators, OperandType.GreaterThan, 2);
			Add(@"\G!", ExpressionItemType.UnaryOperator, ExpressionItemType.UnaryOperatorPredecessors, ExpressionItemPrecedence.UnaryOperators, OperandType.Not, 1, ExpressionItemAssociativity.Right);
			Add(@"\G-", ExpressionItemType.UnaryOperator, ExpressionItemType.UnaryOperatorPredecessors, ExpressionItemPrecedence.UnaryOperators, OperandType.Negate, 1, ExpressionItemAssociativity.Right);
			Add(@"\G\+", ExpressionItemType.UnaryOperator, ExpressionItemType.UnaryOperatorPredecessors, ExpressionItemPrecedence.UnaryOperators, OperandType.None, 1, ExpressionItemAssociativity.Right);
			Add(@"\G\+", ExpressionItemType.AdditiveOperator, ExpressionItemType.AdditiveOperatorPredecessors, ExpressionItemPrecedence.AdditiveOperators, OperandType.Add, 2);
			Add(@"\G-", ExpressionItemType.AdditiveOperator, ExpressionItemType.AdditiveOperatorPredecessors, ExpressionItemPrecedence.AdditiveOperators, OperandType.Subtract, 2);
			Add(@"\G\*", ExpressionItemType.MultiplicativeOperator, ExpressionItemType.MultiplicativeOperatorPredecessors, ExpressionItemPrecedence.MultiplicativeOperators, OperandType.Multiply, 2);
			Add(@"\G/", ExpressionItemType.MultiplicativeOperator, ExpressionItemType.MultiplicativeOperatorPredecessors, ExpressionItemPrecedence.MultiplicativeOperators, OperandType.Divide, 2);
			Add(@"\G\(", ExpressionItemType.OpeningParenthesis, ExpressionItemType.OpeningParenthesisPredecessors, ExpressionItemPrecedence.Parentheses, OperandType.None, 0);
			Add(@"\G\)", ExpressionItemType.ClosingParenthesis, ExpressionItemType.ClosingParenthesisPredecessors, ExpressionItemPrecedence.Parentheses, OperandType.None, 0);
			Add(@"\G\S+", ExpressionItemType.Unrecognized, ExpressionItemType.UnrecognizedPredecessors, ExpressionItemPrecedence.None, OperandType.None, 0);
		} // ExpressionParserRegex

		#endregion

		#region Public methods

		/// <summary>
		/// The first item that fits at the index after an item of the last type; text that fits
		/// none comes back as an Unrecognized item.
		/// </summary>
		public ExpressionItemMatch Match(string input, int index, ExpressionItemType last)
		{
			foreach (ExpressionItemPattern pattern in patterns)
			{
				ExpressionItemMatch match = pattern.Match(input, index, last);
				if (match != null)
				{
					return match;
				}
			}

			ExpressionItemMatchCapture rest = new ExpressionItemMatchCapture(index, input.Length - index, input.Substring(index));
			return new ExpressionItemMatch(new ExpressionItem(ExpressionItemType.Unrecognized, ExpressionItemType.UnrecognizedPredecessors, ExpressionItemPrecedence.None, ExpressionItemAssociativity.None, OperandType.None, 0), rest, rest);
		} // Match

		#endregion

		#region Private methods

		private void Add(string pattern, ExpressionItemType type, ExpressionItemType predecessors, ExpressionItemPrecedence precedence, OperandType operationType, int operationArity, ExpressionItemAssociativity associativity = ExpressionItemAssociativity.Left)
		{
			patterns.Add(new ExpressionItemPattern(null, pattern, type, predecessors, precedence, associativity, operationType, operationArity));
		} // Add

		#endregion
	} // ExpressionParserRegex
} // Lorvenia.SettingConverter.Rules.Parser
