/*
 * Editors group whose RepairEditors leaves the files manager unchanged and returns true on every
 * call. The class also carries a four-row editor table, a two-step registry lookup for an install
 * folder, and path helpers that match those of the other editors groups. The Obsolete attribute
 * has error set, so any reference to this class fails to compile.
 */
using System;
using Melrovex.Registry;
using Microsoft.Win32;

namespace Studio.Data.Facade.FilesManagement.FileEditorsGroups
{
    [Obsolete("Editors represented by the class are not present in LANRATEC", true)]
	internal class WaveWinEditorsGroup :
		IFileEditorsGroup
	{
		#region Fields
		/// <summary>
		/// Value under the main key that names the release subkey.
		/// </summary>
		private static readonly string RELEASE_REG_KEY = "Release";
		/// <summary>
		/// Value inside the release subkey that holds the install folder.
		/// </summary>
		private static readonly string PATH_REG_KEY = "Path";
		/// <summary>
		/// Each row has nine columns read by position: name, launcher path, classes folder, main
		/// class name, extra arguments, the shortcut, editable and removable flags, and an int
		/// order.
		/// </summary>
		private static readonly object[,] EDITORS = { { "Dynamic Synoptic",
														  "_jvm\\bin\\javaw.exe",
														  "classes",
														  "appTopoDynamique",
														  "/LANGUAGE=en,US",
														  true, // createShortCut
														  true, // isEditable
														  false, // isRemovable
														  18 // order
														  },
													  { "P740 File Merger",
														  "_jvm\\bin\\javaw.exe",
														  "classes",
														  "appSetting",
														  "/LANGUAGE=en,US",
														  true, // createShortCut
														  true, // isEditable
														  false, // isRemovable
														  19 // order
														  },
													  { "Scheme Editor",
														  "_jvm\\bin\\javaw.exe",
														  "classes",
														  "appEditeur",
														  "/LANGUAGE=en,US",
														  true, // createShortCut
														  true, // isEditable
														  false, // isRemovable
														  20 // order
														  },
													  { "Synoptic",
														  "_jvm\\bin\\javaw.exe",
														  "classes",
														  "appSynoptique",
														  "/LANGUAGE=en,US",
														  true, // createShortCut
														  true, // isEditable
														  false, // isRemovable
														  21 // order
														  } };
		#endregion
		
		/// <summary>
		/// Path returned by registry key 
		/// </summary>
		/// <returns></returns>
		private static string ObtainAppDirectory()
		{
			string result = string.Empty;

			try
			{
				// The main key gives the release name and the release subkey gives the path; any
				// exception is swallowed and the result stays empty.
				RegistryKey localMachine = AppRegistry.OpenLocMachineCompanySubKey("FennoZa Topology");
				// General key does not exist, means that application is not installed...
				if (localMachine != null)
				{
					// get the release key
					string release = (string)localMachine.GetValue(RELEASE_REG_KEY, "");

					// and retrieve the path of the current folder of studio
					RegistryKey releaseKey = localMachine.OpenSubKey(release);
					if (releaseKey != null)
					{
						result = (string)releaseKey.GetValue(PATH_REG_KEY, "");
						releaseKey.Close();
					}
					localMachine.Close();
				}
			}
			catch
			{
			}
			return result;
		}

		#region IFileEditorsGroup Members

	    /// <summary>
		/// Create or update editors 
		/// </summary>
		/// <param name="fm"></param>
		/// <returns></returns>
		public bool RepairEditors(IFilesManager fm)
		{
            // The default WaveWin editors do not exist in LANRATEC.
            return true;
		}

		#endregion

		/// <summary>
		/// If the combined path is neither a file nor a folder, only the part after the last
		/// backslash is kept, e.g. _jvm\bin\javaw.exe becomes javaw.exe.
		/// </summary>
		private static string GetFullPath(string baseFolderPath, string filePath)
		{
			string fullPath = CombinePath(baseFolderPath, filePath);

			if (!System.IO.File.Exists(fullPath) && !System.IO.Directory.Exists(fullPath))
			{
				fullPath = filePath;
				if (fullPath.Contains("\\"))
				{
					fullPath = fullPath.Remove(0,fullPath.LastIndexOf("\\") + 1);
				}
			}
			return fullPath;
		}

		private static string CombinePath(string path1, string path2)
		{
			path1 = GetDirectoryName(path1);
			// Each leading .. is removed with the character after it, and path1 goes through
			// GetDirectoryName again for each one.
			while (path2.StartsWith(".."))
			{
				path1 = GetDirectoryName(path1);
				path2 = path2.Remove(0, 3);
			}
			// An empty base folder returns path2 as given; otherwise the two are joined with
			// Path.Combine.
			return (string.IsNullOrEmpty(path1))
				? path2
				: System.IO.Path.Combine(path1, path2);
		}

		private static string GetDirectoryName(string path)
		{
			if (string.IsNullOrEmpty(path))
				return string.Empty;

			path = path.Trim();
			// The added backslash makes Path.GetDirectoryName keep the whole folder, e.g. C:\App
			// stays C:\App rather than C:\.
			if (path[path.Length - 1] != '\\')
				path = string.Format("{0}\\", path);
			return (System.IO.Path.GetDirectoryName(path) ?? string.Empty);
		}
	}
}
