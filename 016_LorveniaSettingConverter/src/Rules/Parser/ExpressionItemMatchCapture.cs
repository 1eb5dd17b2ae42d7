using System.Text.RegularExpressions;

namespace Lorvenia.SettingConverter.Rules.Parser
{
	/// <summary>
	/// Defines the ExpressionItemMatchCapture class.
	/// </summary>
	public class ExpressionItemMatchCapture
	{
		#region Public accessors

		/// <summary>
		/// Gets Index.
		/// </summary>
		public int Index { get; }

		/// <summary>
		/// Gets Length.
		/// </summary>
		public int Length { get; }

		/// <summary>
		/// Gets Value.
		/// </summary>
		public string Value { get; }

		#endregion
		
		#region Constructors
		// -------------------------------------------------------------------------------------------
		// Constructors
		// -------------------------------------------------------------------------------------------

		/// <summary>
		/// Initializes a new instance of the <see cref="ExpressionItemMatchCapture"/> class.
		/// </summary>
		public ExpressionItemMatchCapture(int index, int length, string value)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			Index = index;
			// Length and Index describe the span in the input text.
			Length = length;
			// Value is the captured text.
			Value = value;
		} // ExpressionItemMatchCapture

		/// <summary>
		/// Initializes a new instance of the <see cref="ExpressionItemMatchCapture"/> class.
		/// </summary>
		public ExpressionItemMatchCapture(Capture capture)
		{
			#region Code
			#endregion
			// -------------------------------------------------------------------------------------------
			// Code
			// -------------------------------------------------------------------------------------------

			Index = capture.Index;
			// Copies plain values out of the Regex capture so the match does not keep the capture
			// object.
			Length = capture.Length;
			Value = capture.Value;
		} // ExpressionItemMatchCapture

        #endregion
	} // ExpressionItemMatchCapture
} // Lorvenia.SettingConverter.Rules.Parser
