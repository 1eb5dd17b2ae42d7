using System.Collections.Generic;

namespace DataModel.iec61850
{
	/// <summary>
	/// Class to store gooseSignals
	/// </summary>
	public class GooseSignal
	{
		#region Properties

		/// <summary>
		/// Name of the gooseSignal
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// The FCDAs, an IED's GOOSE Outputs are configured to
		/// </summary>
		public List<FCDA> Fcdas { get; set; }

		#endregion
	}
}
