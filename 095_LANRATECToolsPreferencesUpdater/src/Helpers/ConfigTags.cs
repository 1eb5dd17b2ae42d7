namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Class defining XML tags/attributes/node names used in config file (config.xml)
	/// </summary>
	internal sealed class ConfigTags
	{
		// xml tags
		internal const string TagNodeConfiguration = "configuration";
		/// <summary>
		/// These names must match the config.xml elements exactly; XmlReader and XPath compare them
		/// case-sensitively.
		/// </summary>
		internal const string TagNodeSettings = "settings";
		internal const string TagNodeDirectories = "directories";
		internal const string TagNodeEditors = "editors";
		internal const string TagNodeEditor = "editor";
		internal const string TagNodePaths = "paths";
		internal const string TagNodePreRebrInstDefaultPath = "preRebrandingInstallationDefaultPath";
		internal const string TagNodeDebrInstDefaultPath = "debrandedInstallationDefaultPath";
		internal const string TagNodeBrandedInstDefaultPath = "brandedInstallationDefaultPath";
		internal const string TagNodeSetting = "setting";
		internal const string TagAttrName = "name";
		internal const string TagAttrValue = "value";
		/// <summary>
		/// Reserved setting names kept out of the general settings dictionary.
		/// </summary>
		internal const string TagBackupDir = "backupDir";
		internal const string TagAttrId = "id";
		internal const string TagAttrPreV400SubPath = "preV400SubPath";
		internal const string TagAttrPreV500SubPath = "preV500SubPath";
		internal const string TagAttrSubPath = "subPath";
		internal const string TagAttrRemoved = "removed";
		internal const string TagAttrArguments = "arguments";
		internal const string TagLogPath = "logPath";
		internal const string TagNodeDir = "directory";
		/// <summary>
		/// Each special-file tag maps to one SpecialFileTreatment value in LoadDirectories.
		/// </summary>
		internal const string TagNodeIgnoredFile = "ignoredFile";

		/// <summary>
		/// User config file
		/// </summary>
		internal const string TagNodeUserConfigFile = "userConfigFile";
		
		/// <summary>
		/// Predefined connection file (Network Database connections)
		/// </summary>
		internal const string TagNodePredefinedConnectionFile = "predefinedConnectionFile";
		
		/// <summary>
		/// Default connection file (Network Database default connection)
		/// </summary>
		internal const string TagNodeDefaultConnectionFile = "defaultConnectionFile";
		
		/// <summary>
		/// Scan network connection file (Scan network connection)
		/// </summary>
		internal const string TagNodeScanNetworkConnectionFile = "scanNetworkConnectionFile";
		
		/// <summary>
		/// External editors definition file (External editors data)
		/// </summary>
		internal const string TagNodeExternalEditorsFile = "externalEditorsFile";
		
		internal const string TagAttrAppPath = "appPath";
		internal const string TagAttrPreRebrAppPath = "preRebrAppPath";
		internal const string TagAttrBackupPath = "backupPath";
		internal const string TagAttrDebrandedAppPath = "debrandedAppPath";
		
		// other tags
		internal const string TagApplicationDataPattern = "%ApplicationData%";
		internal const string TagLocalApplicationDataPattern = "%LocalApplicationData%";
		internal const string TagProgramFilesPattern = "%ProgramFiles%";
		internal const string TagTempPattern = "%Temp%";
		internal const string TagWorkDirPattern = "%WorkDir%";
		/// <summary>
		/// The value of %backupDir% may itself contain other placeholders; ProcessPath repeats
		/// until nothing changes.
		/// </summary>
		internal const string TagBackupDirPattern = "%backupDir%";

		// .NET assembly/file version and company name
		internal const string TagAppFileVersionPattern = "%appFileVersion%";
		internal const string TagAppAssemblyVersionPattern = "%appAssemblyVersion%";
		/// <summary>
		/// Expands to the company name with spaces replaced by underscores, e.g. "Acme Corp"
		/// becomes "Acme_Corp".
		/// </summary>
		internal const string TagAppCompanyNameLocalAppDataPattern = "%appCompanyNameLocalAppData%";
		/// <summary>
		/// This is a prefix of the LocalAppData tag's text, so that tag is replaced first in
		/// ProcessPath.
		/// </summary>
		internal const string TagAppCompanyName = "%appCompanyName%";
		
		// do not allow instance creation
		private ConfigTags()
		{
		}
	}
}
