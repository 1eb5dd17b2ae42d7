using System;
using System.IO;

using File = System.IO.File;

using Microsoft.Win32;

using TORVATRA.Driver;
using Melrovex.Common;

namespace TORVATRA.MVP
{
	/// <summary>
	/// LocalPath is computed on every read, never stored, so it follows the user-local folder the
	/// common library reports at that moment.
	/// </summary>
	public class UserDriverInitializer
	{
		#region Properties

		/// <summary>
		/// Path of the file driver (Local folder)
		/// </summary>
		public string LocalPath { get { return Melrovex.Common.Environment.GetFolderPath(Melrovex.Common.MelrovexFolder.UserLocal); } }

		#endregion
	}
}
