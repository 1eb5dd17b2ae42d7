using System;
using System.Windows.Forms;

namespace Studio.View.Controls
{
	/// <summary>
	/// Represents the method that will handle the
	/// <see cref="SubItemEndEditing"/> event.
	/// </summary>
	public delegate void SubItemEndEditingEventHandler(Object sender, SubItemEndEditingEventArgs e);

	/// <summary>
	/// Handler for events that carry a SubItemEventArgs.
	/// </summary>
	public delegate void SubItemEventHandler(Object sender, SubItemEventArgs e);
}

namespace Studio.View.Controls
{
	/// <summary>
	/// The item and the index of the sub-item (column) that was clicked.
	/// </summary>
	public class SubItemEventArgs : EventArgs
	{
		public SubItemEventArgs(ListViewItem item, int subItem)
		{
			Item = item;
			SubItem = subItem;
		}

		public ListViewItem Item { get; private set; }

		public int SubItem { get; private set; }
	}

	/// <summary>
	/// The sub-item whose editing ended, with the text it was given.
	/// </summary>
	public class SubItemEndEditingEventArgs : SubItemEventArgs
	{
		public SubItemEndEditingEventArgs(ListViewItem item, int subItem, string displayText, bool cancel)
			: base(item, subItem)
		{
			DisplayText = displayText;
			Cancel = cancel;
		}

		public string DisplayText { get; set; }

		public bool Cancel { get; set; }
	}
}
