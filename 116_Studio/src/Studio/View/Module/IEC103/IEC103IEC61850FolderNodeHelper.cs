using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Module.General;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV;
using Studio.View.Module.IEC103.TLV.Elements;

namespace Studio.View.Module.IEC103
{
    /// <summary>
    /// Presents the basic methods for manipulate node of type <see cref="Studio.Data.Library.IEC61850FolderProxy"/>, in the data browser.
    /// </summary>
    public class IEC103IEC61850FolderNodeHelper : Studio.View.Module.General.NodeHelper.IEC61850FolderNodeHelper 
    {
        /// <summary>
        /// Gets the type of data that is compatible with this node.
        /// </summary>
        public override string CompatibleType
        {
            get
            {
                // Adds only the IEC 103 61850 relevance to the base list. Unlike the other folder
                // helpers, no file type is added here.
                return string.Format(System.Globalization.CultureInfo.InvariantCulture, 
                    "{0},{1}", 
                    base.CompatibleType, 
                    (int)Studio.Data.Model.AreaRelevance.RELEVANCE_IEC103_IEC61850);
            }
        }
        
        /// <summary>
        /// Create a new instance of <see cref="TLVElement"/>, based on the proxy from datafacade of the corresponding node.
        /// </summary>
        /// <param name="element">The element used to create / find the proxy.</param>
        /// <returns>A new TLVElement</returns>
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Any 61850 folder proxy is accepted and shown as the Ed1 element. Any other proxy
            // gives null.
            IEC61850FolderProxy proxy = DataFacade.CreateProxy(element) as IEC61850FolderProxy;

            if (proxy != null)
            {
                IEC103IEC61850Ed1FolderTLVElement result = new IEC103IEC61850Ed1FolderTLVElement(proxy);

                result.Menu = NodeContextMenu;
                result.Toolbar = NodeToolStrip;

                // Refresh runs after the menu and toolbar are set, so the element starts with both
                // attached.
                result.Refresh();

                return result;
            }

            return null;
        }
    }
}
