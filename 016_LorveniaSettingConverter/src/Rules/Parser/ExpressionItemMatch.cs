using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Parser
{
	/// <summary>
	/// Defines the regex item match class.
	/// </summary>
	public class ExpressionItemMatch : ExpressionItem
	{
		#region Public accessors

		/// <summary>
		/// Gets the full capture.
		/// </summary>
		public ExpressionItemMatchCapture FullCapture { get; }

		/// <summary>
		/// Gets the capture.
		/// </summary>
		public ExpressionItemMatchCapture Capture { get; }

		/// <summary>
		/// Gets or sets the operand.
		/// </summary>
		public IOperand Operand { get; set; }

		#endregion
		
		#region Constructors
		// -------------------------------------------------------------------------------------------
		// Constructors
		// -------------------------------------------------------------------------------------------

		/// <summary>
		/// Initializes a new instance of the <see cref="ExpressionItemMatch"/> class.
		/// </summary>
		public ExpressionItemMatch(ExpressionItem item, ExpressionItemMatchCapture fullCapture, ExpressionItemMatchCapture capture) : base(item)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			FullCapture = fullCapture;
			// Capture is the value part and may be narrower than FullCapture.
			Capture = capture;
		} // ExpressionItemMatch

        #endregion
	} // ExpressionItemMatch
} // Lorvenia.SettingConverter.Rules.Parser
