using System;
using System.Collections.Generic;


namespace LANRATEC.Tools.PreferencesUpdater.Helpers
{
	/// <summary>
	/// Class defining configuration of directory structure of Studio
	/// </summary>
	public class ConfigurationDirectory
	{
		// auto-properties
		public string AppPath { get; private set; }
		/// <summary>
		/// Which of these paths applies is chosen by GetWorkModeAppPath.
		/// </summary>
		public string PreRebrAppPath { get; private set; }
		public string DebrandedAppPath { get; private set; }
		public string BackupPath { get; private set; }

		// privates
		private readonly List<SpecialFile> specialFiles = new List<SpecialFile>();

		/// <summary>
		/// Collects special file (eg. user config file, ignored file, predefined 
		/// and default connection file, etc.)
		/// </summary>
		/// <param name="item">
		/// Special file to collect in special file list
		/// </param>
		internal void CollectSpecialFile(SpecialFile item)
		{
			specialFiles.Add(item);
		}

		/// <summary>
		/// Configuration directory constructor
		/// </summary>
		/// <param name="dirAppPath">
		/// Application path of directory
		/// </param>
		/// <param name="dirPreRebrAppPath">
		/// Pre-rebranding-like application path of directory
		/// </param>
		/// <param name="dirBackupPath">
		/// Backup path of directory
		/// </param>
		/// <param name="dirDebrandedAppPath">
		/// Debranded-like application path of directory
		/// </param>
		public ConfigurationDirectory(string dirAppPath, 
				string dirPreRebrAppPath, 
				string dirBackupPath,
		    	string dirDebrandedAppPath)
		{
			AppPath = dirAppPath;
			PreRebrAppPath = dirPreRebrAppPath;
			BackupPath = dirBackupPath;
			DebrandedAppPath = dirDebrandedAppPath;
		}
		
		/// <summary>
		/// Checks if file with specified file name is part of ignored file array
		/// </summary>
		/// <param name="fileName"> 
		/// File name to check
		/// </param>
		/// <param name="treatment">
		/// Special file treatment determining if this file should not be copied, backed up, etc.
		/// </param>
		/// <returns>True if file with file name (param: fileName) is part of the ignored files array</returns>
		public bool IsSpecialFile(string fileName, SpecialFileTreatment treatment)
		{
			if (string.IsNullOrEmpty(fileName))
				return false;
			
			foreach (SpecialFile it in specialFiles)
			{
				// A file matches only on the same name (ignoring case) and the same treatment; a
				// name listed under another treatment does not count.
				if (it.FileName.Equals(fileName, StringComparison.InvariantCultureIgnoreCase) &&
					it.Treatment == treatment)
				{
					return true;
				}
			}
			return false;
		}
		
		/// <summary>
		/// Gets application path for specified work mode
		/// (either pre-rebranding-like app path or branded or debranded)
		/// </summary>
		/// <param name="workMode">
		/// Work mode: Pre-rebrand, debranded or branded
		/// </param>
		/// <returns>
		/// Application path corresponding to work mode (pre-rebr-like app path, debranded-like app path or branded app path)
		/// </returns>
		public string GetWorkModeAppPath(WorkMode workMode)
		{
			// Every mode other than PreRebr and Debranded, including PreV400 and PreV500, uses
			// AppPath.
			switch (workMode)
			{
				case WorkMode.PreRebr:
					return PreRebrAppPath;
				case WorkMode.Debranded:
					return DebrandedAppPath;
				default:
					return AppPath;
			}
		}
	}
}
