using System;

namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Holds only constants; each pattern anchors the whole argument and captures everything after
	/// the '=' as group 1, so "-Action=" with nothing after it does not match.
	/// </summary>
	internal sealed class CommandLinePatterns
	{
		/// <summary>
		/// Pattern to test Action ("BACKUP" or "RESTORE" or "DELETE") input argument of the program
		/// </summary>
		public const string ActionBackup = "BACKUP";
		/// <summary>
		/// Action values are plain strings, so any case-sensitivity of the comparison is decided
		/// where the captured group is compared against them.
		/// </summary>
		public const string ActionRestore = "RESTORE";
		public const string ActionDelete = "DELETE";
		/// <summary>
		/// The escaped '\-' and '\=' match literal characters, so the argument must start exactly
		/// with "-Action=".
		/// </summary>
		public const string ActionPattern = "^\\-Action\\=(.+)$";

		/// <summary>
		/// Pattern to test Work directory (root folder of Network Studio) input argument of the program
		/// </summary>
		public const string WorkDirPattern = "^\\-WorkDir\\=(.+)$";

		/// <summary>
		/// Pattern to test log path input argument of the program
		/// </summary>
		public const string LogPathPattern = "^\\-LogPath\\=(.+)$";

		/// <summary>
		/// Pattern to test Application publisher input argument of the program
		/// </summary>
		public const string PublisherPattern = "^\\-Publisher\\=(.+)$";

		/// <summary>
		/// Pattern to test Application publisher (RESTORE mode) input argument of the program
		/// </summary>
		public const string PublisherToPattern = "^\\-PublisherTo\\=(.+)$";

		/// <summary>
		/// Pattern to test Assembly version input argument of the program
		/// </summary>
		public const string AssemblyVersionPattern = "^\\-AssemblyVersion\\=(.+)$";

		/// <summary>
		/// Pattern to test Assembly version (RESTORE mode) input argument of the program
		/// </summary>
		public const string AssemblyVersionToPattern = "^\\-AssemblyVersionTo\\=(.+)$";

		/// <summary>
		/// Pattern to test File version input argument of the program
		/// </summary>
		public const string FileVersionPattern = "^\\-FileVersion\\=(.+)$";

		/// <summary>
		/// Pattern to test File version (RESTORE mode) input argument of the program
		/// </summary>
		public const string FileVersionToPattern = "^\\-FileVersionTo\\=(.+)$";

		/// <summary>
		/// Pattern to test Username input argument of the program
		/// </summary>
		public const string UsernamePattern = "^\\-Username\\=(.+)$";

		// do not allow instance creation
		private CommandLinePatterns()
		{
		}
	}
}
