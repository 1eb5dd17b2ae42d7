using System.Windows.Forms;
using Studio.View.Module.IEC103;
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
    /// Presents the basic methods for manipulate node of type <see cref="Iec103S30InnerDisturbanceRecordsFolderProxy"/>, in the data browser.
    /// </summary>
    public class IEC103S30InnerDisturbanceRecordsNodeHelper : AbstractExFileFolderNodeHelper
    {
        /// <summary>
        /// Gets the type of data that is compatible with this node.
        /// </summary>
        public override string CompatibleType
        {
            get
            {
                // Adds the inner disturbance record folder relevance and its XML file type to the
                // base compatibility list. Values are formatted with the invariant culture so they
                // are the same in every locale.
                return string.Format(System.Globalization.CultureInfo.InvariantCulture, 
                    "{0},{1},{2}", 
                    base.CompatibleType, 
                    (int)Studio.Data.Model.AreaRelevance.RELEVANCE_IEC103_S30_INNER_DISTURBANCE_RECORD_FOLDER, 
                    (int)DataFileType.IEC103_S30_INNER_DISTURBANCE_RECORD_XML);
            }
        }

        /// <summary>
        /// Create a new instance of <see cref="TLVElement"/>, based on the proxy from datafacade of the corresponding node.
        /// </summary>
        /// <param name="element">The element used to create / find the proxy.</param>
        /// <returns>A new TLVElement</returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the proxy is not an inner disturbance records folder proxy.
            Iec103S30InnerDisturbanceRecordsFolderProxy proxy = DataFacade.CreateProxy(element) as Iec103S30InnerDisturbanceRecordsFolderProxy;

            if (proxy != null)
            {
                IEC103S30InnerDisturbanceRecordsFolderTLVElement result = new IEC103S30InnerDisturbanceRecordsFolderTLVElement(proxy);

                result.Menu = NodeContextMenu;
                result.Toolbar = NodeToolStrip;

                // Refresh comes after the menu and toolbar are assigned, so the element is
                // complete when it is first shown.
                result.Refresh();

                return result;
            }

            return null;
        }

        /// <summary>
        /// React to the node selection, usually in the context menu, and updates the available state of all context menu and tool strip items.
        /// </summary>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // Runs after the base update, so the add-file items stay hidden for this folder.
            base.OnSelectionChanged(proxy);
            mAddNewFileTSB.Available = false;
            mAddNewFileTSMI.Available = false;
        }
    }
}
