/*
 * Sealed holder pairing a text with a checked flag.
 */
namespace Studio.Data.Model
{
	public sealed class DVDefEntry
	{
		#region Public Properties

		public string Text { get; set; }
		public bool Checked { get; set; }

		#endregion
	}
}
