using System.Text.RegularExpressions;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Parser
{
	/// <summary>
	/// Defines the ExpressionItemPattern class.
	/// </summary>
	public class ExpressionItemPattern: ExpressionItem
	{
		#region Private fields

		private Regex regex;

		#endregion
		
		#region Public accessors

		/// <summary>
		/// Gets Name.
		/// </summary>
		public string Name { get; }

		/// <summary>
		/// Gets Pattern.
		/// </summary>
		public string Pattern { get; }

		#endregion

		#region Constructors
		// -------------------------------------------------------------------------------------------
		// Constructors
		// -------------------------------------------------------------------------------------------

		/// <summary>
		/// Initializes a new instance of the <see cref="ExpressionItemPattern"/> class.
		/// </summary>
		public ExpressionItemPattern(string name, string pattern, ExpressionItemType type, 
			ExpressionItemType predecessors, ExpressionItemPrecedence precedence, 
			ExpressionItemAssociativity associativity, OperandType operationType, int operationArity) : 
			base(type, predecessors, precedence, associativity, operationType, operationArity)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			Name = name;
			// The pattern may contain a {0} placeholder that Name fills in.
			Pattern = pattern;

			// we build the regular expression for the item.
			string regexString = !string.IsNullOrEmpty(Name)
				? string.Format(Globals.InternalFormatProvider, Pattern, Name)
				: Pattern;
			// Matching ignores case, so unit tokens that differ only in case also match. Compiled
			// pays a build cost once per item in return for faster matching later.
			regex = new Regex(regexString,RegexOptions.IgnoreCase|RegexOptions.Compiled);
		} // ExpressionItemPattern

        #endregion

		#region Public methods

		/// <summary>
		/// Determines if the input has a match for this expression item.
		/// </summary>
		public virtual ExpressionItemMatch Match(string input, int index, ExpressionItemType last)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			ExpressionItemMatch result = null;

			// we check if this item is allowed after the last one.
			if ((Predecessors | last) != Predecessors)
			{
				// Predecessors is a flag set, so this item is allowed only when every flag in last
				// is included in it.
				return null;
			}

			// Matching begins at index but is not anchored there; an anchor has to come from the
			// pattern itself.
			Match match = regex.Match(input, index);
			if (match.Success)
			{
				// The full capture covers all the text the pattern consumed.
				ExpressionItemMatchCapture fullCapture = new ExpressionItemMatchCapture(match.Groups[0]);
				// With no groups, the capture is the whole match; otherwise only the first group
				// is used.
				ExpressionItemMatchCapture capture = match.Groups.Count == 1
					? new ExpressionItemMatchCapture(match.Groups[0])
					: new ExpressionItemMatchCapture(match.Groups[1]);

				// Records this pattern as the item that produced the match.
				result = new ExpressionItemMatch(this, fullCapture, capture);
			}

			return result;
		} // Match

		#endregion
	} // ExpressionItemPattern
} // Lorvenia.SettingConverter.Rules.Parser
