using System.Windows.Forms;
using Studio.View.Module.IEC103;
using Studio.Data.Driver.Iec103;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Controls;
using Studio.View.Module.General;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;

namespace Studio.View.Module.IEC103
{
    /// <summary>
    /// Presents the basic methods for manipulate node of type <see cref="Iec103S30DataExchangeFolderProxy"/>, in the data browser.
    /// </summary>
    public class IEC103S30DataExchangeNodeHelper : AbstractExFileFolderNodeHelper
    {
        /// <summary>
        /// Gets the type of data that is compatible with this node.
        /// </summary>
        public override string CompatibleType
        {
            // Adds the data exchange folder relevance and the IFDE XML file type to the base list.
            // The invariant culture keeps the integer format the same in every locale.
            get
            {
                return string.Format(System.Globalization.CultureInfo.InvariantCulture, 
                    "{0},{1},{2}", 
                    base.CompatibleType, 
                    (int)Studio.Data.Model.AreaRelevance.RELEVANCE_IEC103_S30_DATAEXCHANGE_FOLDER, 
                    (int)DataFileType.IFDE_XML);
            }
        }

        /// <summary>
        /// Create a new instance of <see cref="TLVElement"/>, based on the proxy from datafacade of the corresponding node.
        /// </summary>
        /// <param name="element">The element used to create / find the proxy.</param>
        /// <returns>A new TLVElement</returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the element does not produce a data exchange folder proxy.
            Iec103S30DataExchangeFolderProxy proxy = DataFacade.CreateProxy(element) as Iec103S30DataExchangeFolderProxy;

            if (proxy != null)
            {
                IEC103S30DataExchangeFolderTLVElement result = new IEC103S30DataExchangeFolderTLVElement(proxy);

                result.Menu = NodeContextMenu;
                result.Toolbar = NodeToolStrip;

                // Refresh runs after the menu and toolbar are set, so the new element starts with
                // both attached.
                result.Refresh();

                return result;
            }

            return null;
        }

        /// <summary>
        /// Adding new files is always hidden here, overriding whatever state the base class set.
        /// </summary>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);
            mAddNewFileTSB.Available = false;
            mAddNewFileTSMI.Available = false;
        }
    }
}
