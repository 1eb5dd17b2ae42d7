/*
 * Tree element for a voltage-level proxy, labelled with the localized "VoltageLevel" prefix and
 * shown with icon 3 in both states.
 */
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.TLV.Elements
{
	public class VoltageLevelTLVElement : TLVElement
	{
		#region Constructor
		/// <summary>
		/// The proxy's Name is passed to the base constructor along with the proxy itself.
		/// </summary>
		public VoltageLevelTLVElement(GenericElementProxy<DataVoltageLevel> el)
            : base(el, el.Name)
		{
		}
		#endregion

		#region Presentation Properties
		protected override string GetPredecessor()
		{
			return Melrovex.Globalization.LanguageResources.GetString("VoltageLevel");
		}

		public override int IndexIcon
		{
			get { return 3;	}
		}

		public override int IndexExpandedIcon
		{
			get { return 3; }
		}
		#endregion
	}
}
