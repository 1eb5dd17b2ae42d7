namespace TORVATRA.Dialog.AdvancedConfiguration
{
	/// <summary>
	/// Holds if the dialog started by the user to add new or edit existing source.
	/// </summary>
	public enum AddSourceDialogStartOption
	{
		/// <summary>
		/// The dialog started by the user to add new source.
		/// </summary>
		Add,

		/// <summary>
		/// The dialog started by the user to edit existing source.
		/// </summary>
		Edit
	}
}
