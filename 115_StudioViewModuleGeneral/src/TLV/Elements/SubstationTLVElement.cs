/*
 * Tree element for a substation proxy, labelled with the localized "Substation" prefix and using
 * icon index 2 whether the node is expanded or collapsed.
 */
using Studio.Data.Library;
using Studio.Data.Model;

namespace Studio.View.Module.General.TLV.Elements
{
	public class SubstationTLVElement : TLVElement
	{
		#region Constructor
		public SubstationTLVElement(SubStationProxy el)
            : base(el)
		{
		}
		#endregion

		#region Presentation Properties
		protected override string GetPredecessor()
		{
			return Melrovex.Globalization.LanguageResources.GetString("Substation");
		}

		public override int IndexIcon
		{
			get { return 2; }
		}

		public override int IndexExpandedIcon
		{
			get { return 2; }
		}
		#endregion
	}
}
