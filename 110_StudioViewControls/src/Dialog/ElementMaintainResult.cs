using System.Windows.Forms;
using Studio.View.Library;

namespace Studio.View.Controls.Dialog
{
	/// <summary>
	/// Struct that exposes the value returned by a class that implements <see cref="IElementRenameView"/> interface
	/// </summary>
	public struct ElementMaintainResult
	{
		/// <summary>
		/// new name of the element
		/// </summary>
		public string name;
		/// <summary>
		/// New description of the element
		/// </summary>
		public string description;
		/// <summary>
		/// Result of the operation
		/// </summary>
		public DialogResult dialogResult;
	}
}
