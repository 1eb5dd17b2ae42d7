/*
 * Walks a directory tree depth-first and queues a "Directory" item per folder and a "File" item
 * per file, with paths shown relative to the root. The root comes from an environment variable or
 * from the caller. A missing or empty root yields a single "Directory not exists" item. Each
 * folder's item precedes its contents, and a folder's files come after all its subfolders.
 */
#region Using Directives

using System;
using System.IO;
using System.Diagnostics;
using System.Text;

#endregion

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
	/// <summary>
	/// Collects the directories and files found below the installation directory,
	/// with their attributes, dates, sizes and versions.
	/// </summary>
	public class InstalledFilesCollector : AbstractCollector
	{
		#region Fields
        public static string FieldsDelimiter = ";";

		private string searchPath;
		#endregion // Fields

		#region Ctor

		public InstalledFilesCollector() : base("Installed Files")
		{
            try
            {
			    // Null when the variable is unset; OnCollect then reports the directory as
			    // missing.
			    searchPath = Environment.GetEnvironmentVariable("JaldeMexMiCOMS1StudioPath");
            }
            catch (Exception) { }
		}

		
		public InstalledFilesCollector(string path) : base("InstalledFilesInformation")
		{
			searchPath = path;
		}

		#endregion // Ctor

		#region Methods

		protected override void OnCollect()
		{
			if (!string.IsNullOrEmpty(searchPath) && Directory.Exists(searchPath))
            {
				GetFileList(searchPath);
            }
			else
			{
				Report("Directory not exists");
			}
		}

		private void GetFileList(string path)
		{
			string [] sDirList = Directory.GetDirectories(path);
			foreach (string sFolder in sDirList)
			{
				Report("Directory", ReportDirectory(sFolder));
				GetFileList(sFolder);
			}

			string [] sFileList = Directory.GetFiles(path);
			foreach (string sFile in sFileList)
			{
				Report("File", ReportFile(sFile));
			}
		}

		private string ReportDirectory(string path)
		{
			DirectoryInfo dirInfo = new DirectoryInfo(path);

			// Replace keeps the separator after the root: for root C:\App, the folder C:\App\bin
			// shows as .\\bin.
			StringBuilder info = new StringBuilder(path.Replace(searchPath, @".\"));
			
			info.AppendFormat(", Attributes: {0}", dirInfo.Attributes.ToString());

			return info.ToString();
		}

		private static string GetFileSize(long size)
		{
            return String.Format("{0} B", size);
		}

		private string ReportFile(string path)
		{
			StringBuilder info = new StringBuilder(path.Replace(searchPath, @".\"));

			FileInfo fileInfo = new FileInfo(path);

			if (fileInfo.Exists)
			{
				info.AppendFormat("{1} Attributes: {0}", fileInfo.Attributes.ToString(), FieldsDelimiter);
				info.AppendFormat("{1} Modified: {0}", fileInfo.LastWriteTime.ToShortDateString(), FieldsDelimiter);
				info.AppendFormat("{1} Size: {0}", GetFileSize(fileInfo.Length), FieldsDelimiter);
				try
				{
					if (fileInfo.Extension.Equals(".exe", StringComparison.InvariantCultureIgnoreCase)
                        || fileInfo.Extension.Equals(".dll", StringComparison.InvariantCultureIgnoreCase))
					{
						info.AppendFormat("{1} Version: {0}", FileVersionInfo.GetVersionInfo(path).FileVersion, FieldsDelimiter);
					}
				}
				catch
				{
					info.Append(", Version extraction error");
				}
			}
			else
			{
				info.Append(", File doesn't exist");
			}

			return info.ToString();
		}
		#endregion // Methods
	}
}
