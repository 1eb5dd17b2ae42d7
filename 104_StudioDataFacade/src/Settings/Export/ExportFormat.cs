namespace Studio.Data.Facade.Settings.Export
{
	/// <summary>
	/// Defines the different export formats supported by the studio.
	/// </summary>
	public enum ExportFormat
	{
		/// <summary>
		/// The export format is "None".
		/// </summary>
		None = 0,

		/// <summary>
		/// The export format is "CSV".
		/// </summary>
		Csv,

		/// <summary>
		/// The export format is "CAPE".
		/// </summary>
		Cape,

        /// <summary>
        /// The export format is "TXT".
        /// </summary>
        Txt,

        /// <summary>
		/// The export format is "Excel 97 - 2003".
		/// </summary>
		Xls,

		/// <summary>
		/// The export format is "Relay Settings Interchange".
		/// </summary>
		Xrio,

		/// <summary>
		/// The export format is "Schema based xml".
		/// </summary>
		Xml,

		/// <summary>
		/// The export format is "Microsoft Word 97 - 2003".
		/// </summary>
		Doc,

		// Names the document module uses for the same formats
		CSV = Csv,
		CAPE = Cape,
		TextCape = Txt,
		TABLE = Xls,
		XRIO = Xrio,
		XML = Xml,
	}
}
