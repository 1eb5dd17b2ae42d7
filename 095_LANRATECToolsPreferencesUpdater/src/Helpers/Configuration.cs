using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.IO;


namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Configuration details of preferences updater, e.g. all settings, directories being part 
	/// of backup or restore process, editors removed from Studio, etc.
	/// </summary>
	public class Configuration
	{
		// auto-properties
		public ConfigurationVersion AppFileVersionFrom { get; private set; }
		public ConfigurationVersion AppAssemblyVersionFrom { get; private set; }
		public String AppCompanyNameFrom { get; private set; }
		public ConfigurationVersion AppFileVersionTo { get; private set; }
		public ConfigurationVersion AppAssemblyVersionTo { get; private set; }
		public String AppCompanyNameTo { get; private set; }
		/// <summary>
		/// Null until ProcessCommandLineParams runs; ProcessPath trims it and throws before then.
		/// </summary>
		public String WorkDir { get; private set; }
		public WorkMode WorkModeFrom { get; private set; }
		public WorkMode WorkModeTo { get; private set; }
		public string Username { get; private set; }
		/// <summary>
		/// False when config.xml is missing or malformed; the collections may then be empty or
		/// partly filled.
		/// </summary>
		public bool Loaded { get; private set; }
		
		// dictionary private member 
		private readonly Dictionary<string, string> settingsDict = new Dictionary<string, string>();
		
		/// <summary>
		/// Gets value of a setting 'key'
		/// </summary>
		/// <param name="key">
		/// Key of a setting
		/// </param>
		/// <returns>
		/// Value corresponding to the setting 'key'
		/// </returns>
		public string GetSetting(string key)
		{
			// Returns null for an unknown key instead of throwing.
			if (!settingsDict.ContainsKey(key))
				return null;
			
			return settingsDict[key];
		}
		
		// directories private member 
		private readonly List<ConfigurationDirectory> directoriesList = new List<ConfigurationDirectory>();
		
		/// <summary>
		/// Gets list of all browsable (previously: treeviewable) directories
		/// from backup/restore process
		/// </summary>
		public ICollection<ConfigurationDirectory> DirectoriesList
		{
			// Returns the live list, so changes made by callers affect the configuration.
			get { return directoriesList; }
		}
		
		// editors private member
		private readonly List<ConfigurationEditor> editorsList = new List<ConfigurationEditor>();
		
		/// <summary>
		/// Gets list of all editors user defined and proprietary
		/// </summary>
		public ICollection<ConfigurationEditor> EditorsList
		{
			get { return editorsList; }
		}
		
		// config file private member
		private readonly ConfigFile configFile = new ConfigFile();
		
		/// <summary>
		/// Private constructor called by Instance singleton getter.
		/// Loads the actual program configuration
		/// </summary>
		private Configuration()
		{
			AppCompanyNameFrom = string.Empty;
			AppFileVersionFrom = new ConfigurationVersion();
			AppAssemblyVersionFrom = new ConfigurationVersion();
			
			AppCompanyNameTo = string.Empty;
			AppFileVersionTo = new ConfigurationVersion();
			AppAssemblyVersionTo = new ConfigurationVersion();
			
			// load from configfile (Load method cleans up all arguments: settingsDict, directoriesList, editorsList)
			Loaded = configFile.Load(settingsDict, directoriesList, editorsList);
		}
		
		private static object Lock = new object();
		private static Configuration mInstance;
		
		/// <summary>
		/// Gets instance of singleton
		/// </summary>
		public static Configuration Instance
		{
			get
			{
				// Support multithreaded applications through
				// 'Double checked locking' pattern which (once
				// the instance exists) avoids locking each
				// time the method is invoked
				if (mInstance == null)				
				{
					// Lock on a private object; the second null check stops two threads from both
					// constructing.
					lock (Lock)
					{
						if (mInstance == null)
							mInstance = new Configuration();
					}
				}
				
				return mInstance;
			}
		}
		
		/// <summary>
		/// Gets log path (location and filename of log file)
		/// </summary>
		public string LogPath 
		{
			// Expanded on every read with the "from" parameters; its value changes once WorkDir
			// and Username are set.
			get { return ProcessPath(configFile.LogPath, false, Username); }
		}
		
		/// <summary>
		/// Gets Pre-Rebranding default installation path
		/// </summary>
		public string PreRebrInstDefPath 
		{
			get { return configFile.PreRebrInstDefPath; }
		}
		
		/// <summary>
		/// Pre-Rebranding-like installation path (after restore)
		/// </summary>
		public string DebrandedInstDefPath 
		{
			get { return configFile.DebrandedInstDefPath; }
		}
		
		/// <summary>
		/// Gets Branded default installation path
		/// </summary>
		public string BrandedInstDefPath 
		{
			get { return configFile.BrandedInstDefPath; }
		}

		/// <summary>
		/// Replaces patterns in 'inputPath' with its respective values
		/// and replaces this patterns recursively until no pattern is left
		/// </summary>
		/// <param name="inputPath">
		/// Input path to be processed from pattern(s) to actual path value(s)
		/// </param>
		/// <param name="useRestoreParams">
		/// Specifies whether params passed for restore process (AppFileVersionTo, AppAssemblyVersionTo, 
		/// AppCompanyNameTo) should be used instead (during restore) of 
		/// normal params (AppFileVersionFrom, AppAssemblyVersionFrom, AppCompanyNameFrom)
		/// </param>
		/// <param name="username">
		/// String containing current username
		/// </param>
		/// <returns></returns>
		public string ProcessPath(string inputPath, bool useRestoreParams, String username)
		{
			// Recursion stops when a pass changes nothing; a placeholder whose value contains its
			// own tag makes it recurse without end.
			if (string.IsNullOrEmpty(inputPath))
				return string.Empty;
			
			StringBuilder path = new StringBuilder(inputPath);
			
			// replace backup dir, work dir, temp, program files, application data and local application data patterns
			path.Replace(ConfigTags.TagBackupDirPattern, configFile.BackupDir);
			// The trailing separator is trimmed so that "%WorkDir%\x" does not become a path with
			// a doubled backslash.
			path.Replace(ConfigTags.TagWorkDirPattern, WorkDir.TrimEnd(Path.DirectorySeparatorChar));
			path.Replace(ConfigTags.TagTempPattern, Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar));
			path.Replace(ConfigTags.TagProgramFilesPattern,
				Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles));
			path.Replace(ConfigTags.TagApplicationDataPattern, ConfigurationHelper.ConstructAppData(username));
			path.Replace(ConfigTags.TagLocalApplicationDataPattern, ConfigurationHelper.ConstructLocalAppData(username));
			
			// use restore parameters (E.g. while restoring, backup files are stored in path 
			// defined by _current_ parameters but they need to be restored according to parameters
			// defined with switch -AssemblyVersionTo, -FileVersionTo, -PublisherTo)
			if (useRestoreParams)
			{
				path.Replace(ConfigTags.TagAppFileVersionPattern, AppFileVersionTo.ToString());
				path.Replace(ConfigTags.TagAppAssemblyVersionPattern, AppAssemblyVersionTo.ToString());
				// Must come before the %appCompanyName% replacement below.
				path.Replace(ConfigTags.TagAppCompanyNameLocalAppDataPattern, AppCompanyNameTo.ToString().Replace(' ', '_'));
				path.Replace(ConfigTags.TagAppCompanyName, AppCompanyNameTo);
			}
			else
			{
				path.Replace(ConfigTags.TagAppFileVersionPattern, AppFileVersionFrom.ToString());
				path.Replace(ConfigTags.TagAppAssemblyVersionPattern, AppAssemblyVersionFrom.ToString());
				path.Replace(ConfigTags.TagAppCompanyNameLocalAppDataPattern, AppCompanyNameFrom.ToString().Replace(' ', '_'));
				path.Replace(ConfigTags.TagAppCompanyName, AppCompanyNameFrom);
			}

			// if the value of path after replacements is different from last one, call ProcessPath recursively
			string newValue = path.ToString();
			// The case-insensitive comparison also ends the recursion when a pass changes only
			// letter case.
			if (!inputPath.Equals(newValue, StringComparison.InvariantCultureIgnoreCase))
				return ProcessPath(newValue, useRestoreParams, username);

			return newValue;
		}
		
		/// <summary>
		/// Processes all command line arguments: all from syntax 1: BACKUP/DELETE + build parameter 
		/// and if user wants to restore sources, all from syntax 2: RESTORE + all build parameters
		/// </summary>
		/// <param name="cmd">
		/// Command line provider object having information on all command line arguments passed
		/// </param>
		/// <returns>
		/// True if processing is successful, false otherwise 
		/// </returns>
		public bool ProcessCommandLineParams(CommandLineHelper cmd)
		{
			// predefined work dir and log path (defined in the config file) will use this value for
			// the %WorkDir% placeholder
			WorkDir = cmd.WorkDir;

			// WorkDir has to be set first because the log path may contain %WorkDir%.
			if (!ProgramLog.IsInitialized() && !ProgramLog.Init(LogPath))
			{
				ProgramLog.Warn(string.Format(
					"Unable to initialize program log. Log path: {0}.", LogPath));
			}
			
			// check if all necessary information, i.e. application company name, application version 
			// (to/from) has been passed throw command line
			if (string.IsNullOrEmpty(cmd.AssemblyVersionFrom) ||
				string.IsNullOrEmpty(cmd.FileVersionFrom) ||
				string.IsNullOrEmpty(cmd.PublisherFrom))
			{
				ProgramLog.Error(
					"Information on application version (from) and application company name (from) is missing, aborting...");
				return false;
			}

			// A malformed version string throws FormatException here rather than returning false.
			AppAssemblyVersionFrom = new ConfigurationVersion(cmd.AssemblyVersionFrom);
			AppFileVersionFrom = new ConfigurationVersion(cmd.FileVersionFrom);
			AppCompanyNameFrom = cmd.PublisherFrom;
			WorkModeFrom = cmd.WorkModeFrom;
			Username = cmd.Username;
			
			// "To" values are required and read only for restore; for other actions they stay at
			// their defaults.
			if (WorkAction.Restore == cmd.WorkAction)
			{
				if (string.IsNullOrEmpty(cmd.AssemblyVersionTo) ||
					string.IsNullOrEmpty(cmd.FileVersionTo) ||
					string.IsNullOrEmpty(cmd.PublisherTo))
				{
					ProgramLog.Error(
						"Information on application version (to) and application company name (to) is missing, aborting...");
					return false;
				}

				AppAssemblyVersionTo = new ConfigurationVersion(cmd.AssemblyVersionTo);
				AppFileVersionTo = new ConfigurationVersion(cmd.FileVersionTo);
				AppCompanyNameTo = cmd.PublisherTo;
				WorkModeTo = cmd.WorkModeTo;
			}
			return true;
		}
	}
}
