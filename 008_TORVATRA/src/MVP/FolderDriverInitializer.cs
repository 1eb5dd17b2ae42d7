using System;
using System.IO;

using Melrovex.Common;
using TORVATRA.Driver;

namespace TORVATRA.MVP
{
	/// <summary>
	/// Plain public fields with no validation; any of the versions, the comment or the path may be
	/// null or empty when this reaches its consumer.
	/// </summary>
	public class FolderDriverInitializer
	{
		#region Properties

		/// <summary>
		/// Index version of the driver
		/// </summary>
		public string IndexVersion;

		/// <summary>
		/// Description version of the driver
		/// </summary>
		public string DescriptionVersion;

		/// <summary>
		/// User comment
		/// </summary>
		public string UserComment;

		/// <summary>
		/// Path of the file driver (Local folder)
		/// </summary>
		public string LocalPath;

		#endregion
	}
}
