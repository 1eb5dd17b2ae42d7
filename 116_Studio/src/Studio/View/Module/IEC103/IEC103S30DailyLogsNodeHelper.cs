using System.Windows.Forms;
using Studio.Data.Driver.Iec103;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Module.General;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;

namespace Studio.View.Module.IEC103
{
    /// <summary>
    /// Presents the basic methods for manipulate node of type <see cref="Iec103S30DailyLogsFolderProxy"/>, in the data browser.
    /// </summary>
    public class IEC103S30DailyLogsNodeHelper : AbstractExFileFolderNodeHelper
    {
        /// <summary>
        /// Gets the type of data that is compatible with this node.
        /// </summary>
        public override string CompatibleType
        {
            // Adds the daily logs folder relevance and the IFDL XML file type to the base
            // compatibility list. The list is formatted with the invariant culture so the integer
            // values do not depend on the locale.
            get
            {
                return string.Format(System.Globalization.CultureInfo.InvariantCulture, 
                    "{0},{1},{2}", 
                    base.CompatibleType, 
                    (int)Studio.Data.Model.AreaRelevance.RELEVANCE_IEC103_S30_DAILY_LOGS_FOLDER, 
                    (int)DataFileType.IFDL_XML);
            }
        }

        /// <summary>
        /// Create a new instance of <see cref="TLVElement"/>, based on the proxy from datafacade of the corresponding node.
        /// </summary>
        /// <param name="element">The element used to create / find the proxy.</param>
        /// <returns>A new TLVElement</returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the proxy for the element is not a daily logs folder proxy.
            Iec103S30DailyLogsFolderProxy proxy = DataFacade.CreateProxy(element) as Iec103S30DailyLogsFolderProxy;

            if (proxy != null)
            {
                IEC103S30DailyLogsFolderTLVElement result = new IEC103S30DailyLogsFolderTLVElement(proxy);

                result.Menu = NodeContextMenu;
                result.Toolbar = NodeToolStrip;

                // Refresh runs after the menu and toolbar are assigned, so the element starts with
                // both in place.
                result.Refresh();

                return result;
            }

            return null;
        }

        /// <summary>
        /// Adding new files is always hidden for this folder, on both the toolbar and the menu,
        /// whatever the base class enables.
        /// </summary>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);
            mAddNewFileTSB.Available = false;
            mAddNewFileTSMI.Available = false;
        }
    }
}
