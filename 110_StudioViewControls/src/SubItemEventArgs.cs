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
