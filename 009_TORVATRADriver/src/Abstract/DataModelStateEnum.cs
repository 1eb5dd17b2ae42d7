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
		Corrupted,
		/// <summary>	A model the current software cannot work with. </summary>
		Incompatible,
		/// <summary>	A model that cannot be installed here; the file's message tells why. </summary>
		CANNOT_INSTALL,
		/// <summary>	The same state under the name the wizard's presenter reads. </summary>
		CannotInstall = CANNOT_INSTALL,
		/// <summary>	A newer version than the installed one is available. </summary>
		UPDATE_AVAILABLE,
		/// <summary>	A model that needs a licence. </summary>
		LICENCE_REQUIRED,
		/// <summary>	A model that needs a support contract. </summary>
		SUPPORT_REQUIRED,
		/// <summary>	A model new in the supported software. </summary>
		NEW_IN_SW_SUPPORT,
		/// <summary>	None of the model's languages is selected. </summary>
		SELECT_LANGUAGE
	}
}
