using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Parser
{
	/// <summary>
	/// Defines the ExpressionItemUnitPattern class.
	/// </summary>
	public class ExpressionItemUnitPattern : ExpressionItemPattern
	{
		#region Private fields

		/// <summary>
		/// When set, a match reports the inner group as both its full span and its value.
		/// </summary>
		private bool captureOnly;

		#endregion

		#region Constructors
		// -------------------------------------------------------------------------------------------
		// Constructors
		// -------------------------------------------------------------------------------------------

		/// <summary>
		/// Initializes a new instance of the <see cref="ExpressionItemUnitPattern"/> class.
		/// </summary>
		public ExpressionItemUnitPattern(string name, string pattern, ExpressionItemType type, 
			ExpressionItemType predecessors, ExpressionItemPrecedence precedence, 
			ExpressionItemAssociativity associativity, OperandType operationType, int operationArity,
			bool captureOnly) : 
			base(name, pattern, type, predecessors, precedence, associativity, operationType, operationArity)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			this.captureOnly = captureOnly;
		} // ExpressionItemUnitPattern

        #endregion

		#region Public methods

		/// <summary>
		/// Determines if the input has a match for this expression item.
		/// </summary>
		public override ExpressionItemMatch Match(string input, int index, ExpressionItemType last)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			ExpressionItemMatch expressionItemMatch = base.Match(input, index, last);
			// A failed regex or predecessor check passes through as null.
			if (expressionItemMatch != null)
			{
				// we try to parse the unit string to check if it is a valid unit.
				if (UnitParser.Parse(expressionItemMatch.Capture.Value) == null)
				{
					// A null here means the capture is not a valid unit; Parse as shown always
					// returns a unit.
					return null;
				}

				if (captureOnly)
				{
					// Replaces the full capture with the inner one, so only the unit text is
					// consumed, not any surrounding text the pattern needed.
					expressionItemMatch = new ExpressionItemMatch(expressionItemMatch, expressionItemMatch.Capture, 
						expressionItemMatch.Capture);
				}
			}

			return expressionItemMatch;
		} // Match

		#endregion
	} // ExpressionItemUnitPattern
} // Lorvenia.SettingConverter.Rules.Parser
