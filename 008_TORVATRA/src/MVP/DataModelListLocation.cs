namespace TORVATRA.MVP
{
	/// <summary>
	/// The location of the data model list
	/// </summary>
	public enum DataModelListLocation
	{
		/// <summary>
		/// List of local data models
		/// </summary>
		Local,

		/// <summary>
		/// List of source data models
		/// </summary>
		Source,

		/// <summary>
		/// List of imported data models
		/// </summary>
		Import,

		/// <summary>
		/// Not specified
		/// </summary>
		None
	}
}
