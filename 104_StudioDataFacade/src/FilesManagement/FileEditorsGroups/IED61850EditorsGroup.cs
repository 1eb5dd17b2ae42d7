/*
 * Adds or refreshes a built-in external editor in a files manager from a one-row table of
 * defaults. RepairEditors reads an install folder from a registry value and returns false when
 * none is found; otherwise, for each row, it either adds a new editor or overwrites the properties
 * of the one already registered under the row's display name. The path helpers resolve the
 * executable against that folder and fall back to the bare file name when the combined path does
 * not exist. The Obsolete attribute has error set, so any reference to this class fails to
 * compile.
 */
using System;
using Melrovex.Registry;
using Microsoft.Win32;

namespace Studio.Data.Facade.FilesManagement.FileEditorsGroups
{
    [Obsolete("IED Configurator is no longer not represented by separate class, it is included in tools list in FileManager", true)]
    internal class IED61850EditorsGroup :
		IFileEditorsGroup
	{
		#region Fields
		private static readonly string PATH_REG_KEY = "Path";
		/// <summary>
		/// Read by column index: 0 ID name, 1 display name, 2 executable path under the install
		/// folder, 3 arguments, 4 to 7 the shortcut, editable, removable and built-in flags, 8 the
		/// order as an int, 9 and 10 the single-instance and studio-locked flags. RepairEditors
		/// casts each cell by position, so columns must keep their order and types.
		/// </summary>
		private static readonly object[,] DEFAULT_EDITORS = { { "IEC61850IEDConfigurator",
																  "IEC 61850 IED Configurator",
																  "IEC61850_IED_Configurator.exe",
																  "",
																  true, // createShortCut
																  true, // isEditable
																  false, // isRemovable
																  true, // isBuildIn
																  1, // order
																  false,  // single instance allowed
																  true // studiolocked
															  }
                                                            };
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
				// All exceptions are swallowed, so a missing key, a missing value or a read error
				// each end in an empty string.
				RegistryKey localMachine = AppRegistry.OpenLocMachineCompanySubKey("IED Configurator");
				// General key does not exist, means that application is not installed...
				if (localMachine != null)
				{
					// and retrieve the path of the current folder of studio
					result = (string)localMachine.GetValue(PATH_REG_KEY, "");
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
			bool result = true;
			string appFolderPath = ObtainAppDirectory();

			// An empty folder means nothing is added or updated; result is never changed
			// afterwards, so every other case returns true.
			if (string.IsNullOrEmpty(appFolderPath))
				return false;

			int editorsCount = 0;
			if (DEFAULT_EDITORS != null)
			{
				editorsCount = DEFAULT_EDITORS.GetLength(0);
			}

			// Rows are matched by display name in column 1; a match is updated in place and
			// anything else is added.
			for (int i = 0; i < editorsCount; ++i)
			{
				//Editor full path
				string editorFullPath = GetFullPath(appFolderPath, (string)DEFAULT_EDITORS[i, 2]);

				//Editor path : check if editor already exists
                if (!fm.Editors.Contains((string)DEFAULT_EDITORS[i, 1]))
				{
					FileExternalEditor newEditor = fm.Editors.Add(
						(string)DEFAULT_EDITORS[i, 0], //IDName
						(string)DEFAULT_EDITORS[i, 1], //Editor.Name
						editorFullPath,
						(string)DEFAULT_EDITORS[i, 3] //Arguments
						) as FileExternalEditor;

					// The Add result is cast with as, so if it is not a FileExternalEditor the
					// row's settings are not applied.
					if (newEditor != null)
					{
						newEditor.IDName = (string)DEFAULT_EDITORS[i, 0];
						newEditor.Arguments = (string)DEFAULT_EDITORS[i, 3];
						newEditor.AddShortcut = (bool)DEFAULT_EDITORS[i, 4];
						newEditor.IsEditable = (bool)DEFAULT_EDITORS[i, 5];
						newEditor.IsRemovable = (bool)DEFAULT_EDITORS[i, 6];
						newEditor.IsBuildIn = (bool)DEFAULT_EDITORS[i, 7];
						newEditor.Order = (int)DEFAULT_EDITORS[i, 8];
						newEditor.SingleInstanceAllowed = (bool)DEFAULT_EDITORS[i, 9];
						newEditor.LockStudio = (bool) DEFAULT_EDITORS[i, 10];
					}
				}
				else
				{
					//Update editor
                    var currentEditor = fm.Editors[(string)DEFAULT_EDITORS[i, 1]] as FileExternalEditor;

					// The path is re-resolved on every run, so a changed install folder is written
					// back into the existing editor.
					currentEditor.Path = editorFullPath;
					currentEditor.IDName = (string)DEFAULT_EDITORS[i, 0];
					currentEditor.Arguments = (string)DEFAULT_EDITORS[i, 3];
					currentEditor.AddShortcut = (bool)DEFAULT_EDITORS[i, 4];
					currentEditor.IsEditable = (bool)DEFAULT_EDITORS[i, 5];
					currentEditor.IsRemovable = (bool)DEFAULT_EDITORS[i, 6];
					currentEditor.IsBuildIn = (bool)DEFAULT_EDITORS[i, 7];
					currentEditor.Order = (int)DEFAULT_EDITORS[i, 8];
					currentEditor.SingleInstanceAllowed = (bool)DEFAULT_EDITORS[i, 9];
					currentEditor.LockStudio = (bool)DEFAULT_EDITORS[i, 10];
				}
			}

			return result;
		}

		#endregion

		/// <summary>
		/// Example: folder C:\App and file tool.exe give C:\App\tool.exe when it exists; if neither
		/// a file nor a folder is there, only the text after the last backslash is returned.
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
			while (path2.StartsWith(".."))
			{
				path1 = GetDirectoryName(path1);
				path2 = path2.Remove(0, 3);
			}
			return (string.IsNullOrEmpty(path1))
				? path2
				: System.IO.Path.Combine(path1, path2);
		}

		/// <summary>
		/// Appending a backslash first makes Path.GetDirectoryName return the folder itself, so
		/// C:\App stays C:\App instead of becoming C:\; null or empty input gives an empty string.
		/// </summary>
		private static string GetDirectoryName(string path)
		{
			if (string.IsNullOrEmpty(path))
				return string.Empty;

			path = path.Trim();
			if (path[path.Length - 1] != '\\')
				path = string.Format("{0}\\", path);
			return (System.IO.Path.GetDirectoryName(path) ?? string.Empty);
		}
	}
}
