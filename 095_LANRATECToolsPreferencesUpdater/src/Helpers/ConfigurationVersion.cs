using System;


namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Configuration version containing information about the Studio version (-AssemblyVersion)
	/// </summary>
	public class ConfigurationVersion
	{
		/// <summary>
		/// Stored as parsed and as the original text, so ToString keeps the caller's form, e.g.
		/// "3.5" is not padded.
		/// </summary>
		private Version versionObject;
		private string versionString;
		
		/// <summary>
		/// ConfigurationVersion default constructor
		/// </summary>
		public ConfigurationVersion()
			: this("0.0.0.0")
		{
		}
		
		/// <summary>
		/// ConfigurationVersion constructor
		/// </summary>
		/// <param name="version">
		/// Version string (e.g. 3.5.6.3)
		/// </param>
		public ConfigurationVersion(string version)
		{
			// Throws on null or malformed input; at least two components are needed, e.g. "3.5".
			versionObject = new Version(version);
			versionString = version;
		}
		
		/// <summary>
		/// Compares this ConfigurationVersion class' object with another ConfigurationVersion class' object
		/// </summary>
		/// <param name="version">
		/// Another ConfigurationVersion object to compare with
		/// </param>
		/// <returns>
		/// Returns 0 if this object is equal to version object,
		/// returns -1 (less than version) or +1 (greater than version)
		/// </returns>
		public int CompareTo(object version)
		{
			ConfigurationVersion configVersion = version as ConfigurationVersion;
			// A non-ConfigurationVersion argument becomes null and throws NullReferenceException.
			return versionObject.CompareTo(configVersion.versionObject);
		}
		
		/// <summary>
		/// Converts ConfigurationVersion object to string
		/// </summary>
		/// <returns>Version string</returns>
		public override string ToString()
		{
			return versionString;
		}
	}
}
