/*
 * Wraps a bay proxy as a tree element labelled with the proxy's Name. It adds the localized "Bay"
 * string as its predecessor and shows one bay icon whether the node is collapsed or expanded.
 */
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.TLV.Elements.Connection
{
    public class BayTLVElement : TLVElement
    {
        /// <summary>
        /// Constructs new Bay TLV Element.
        /// </summary>
        /// <param name="el">The element to bind.</param>
        public BayTLVElement(GenericElementProxy<DataBay> el)
            : base(el, el.Name)
        { }

        protected override string GetPredecessor()
        {
            return LanguageResources.GetString("Bay");
        }

        /// <summary>
        /// Same index as IndexIcon, so expanding a bay node leaves its icon unchanged.
        /// </summary>
        public override int IndexExpandedIcon
        {
            get
            {
                return Studio.Settings.AmosGuiIconIndex.Amos_Gui_Icon_Bay;
            }
        }

        public override int IndexIcon
        {
            get
            {
                return Studio.Settings.AmosGuiIconIndex.Amos_Gui_Icon_Bay;
            }
        }
    }
}
