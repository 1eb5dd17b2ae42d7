/*
 * Fallback tree element for any element proxy, labelled with the localized "Unknown" prefix and
 * shown with icon index 0 in both expanded and collapsed states.
 */
using Studio.Data.Model;

using Studio.Data.Library;



namespace Studio.View.Module.General.TLV.Elements
{
	public class UnsupportedTLVElement : TLVElement
	{
		#region Constructor
		public UnsupportedTLVElement( IElementProxy  el )
			: base( el )
		{
		}
		#endregion

		#region Presentation Properties
		protected override string GetPredecessor()
		{
			return Melrovex.Globalization.LanguageResources.GetString("Unknown");
		}

		public override int IndexIcon
		{
			get { return 0; }
		}
        public override int IndexExpandedIcon
        {
            get { return 0; }
        }
		#endregion
	}
}
