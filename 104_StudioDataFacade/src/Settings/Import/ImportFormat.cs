namespace Studio.Data.Facade.Settings.Import
{
	/// <summary>
	/// Defines the supported formats for Import.
	/// </summary>
	public enum ImportFormat
	{
		/// <summary>
		/// Defines the none type of import.
		/// </summary>
		None,

		/// <summary>
		/// Defines the excel type of import.
		/// </summary>
		Xls,

		/// <summary>
		/// Defines the xml type of import.
		/// </summary>
		Xml,

		// Names the document module uses for the same formats
		XLS = Xls,
		XML = Xml
	}
}
