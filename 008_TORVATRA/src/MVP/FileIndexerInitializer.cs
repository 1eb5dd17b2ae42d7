/*
 * Holds only a public Location string field, with no behavior.
 */
using TORVATRA.Driver;
using Melrovex.Common;

namespace TORVATRA.MVP
{
	public class FileIndexerInitializer
	{
		#region Properties

		/// <summary>
		/// FileIndexer Location
		/// </summary>
		public string Location;

		#endregion
	}
}
