namespace TORVATRA.Driver.Abstract
{
	/// <summary>
	/// States a data model file can be in relative to what is installed.
	/// </summary>
	public enum DataModelStateEnum
	{
		/// <summary>	A none. </summary>
		None,
		/// <summary>	A not installed. </summary>
		NotInstalled,
		/// <summary>	A actual. </summary>
		Actual,
		/// <summary>	A out of date state. </summary>
		OutOfDate,
		/// <summary>	A cannot be installed state. </summary>
		CannotBeInstalled,
		/// <summary>	A can't be replaced by older version state. </summary>
		NonReplaceable,
		/// <summary>	A value indicating that the file was not found. </summary>
		NotFound,
		/// <summary>	A the file is corrupted. </summary>
		Corrupted
	}
}
