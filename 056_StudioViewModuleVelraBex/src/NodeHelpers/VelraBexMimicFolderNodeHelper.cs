/*
 * Handles EPro mimic folders. The compatible type is built from the DataFileFolder type name, the
 * literal "22" and the EPro value, and matching folder proxies become EProMimicFolderTLVElement
 * nodes that use this helper's menu and toolbar.
 */
using Studio.View.Module.General.NodeHelper;
using Studio.Data.Library;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.View.Library.Classes;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System.Globalization;

namespace Studio.View.Module.VelraBex.NodeHelpers
{
    class VelraBexMimicFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        public override string CompatibleType
        {
            get
            {
                // This matches the logic folder helper's key format, and only the middle field,
                // "22" here, tells the two apart.
                return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", typeof(DataFileFolder).ToString(), "22", Data.Model.EProProtocol.EPro);
            }
        }

        public override TLVElement CreateTLVElement(IElement element)
        {
            IElementProxy proxy = DataFacade.CreateProxy(element);
            // Proxies that are not file folder proxies give null.
            if (proxy is AbstractFileFolderProxy)
            {
                EProMimicFolderTLVElement newElt = new EProMimicFolderTLVElement((AbstractFileFolderProxy)proxy);
                newElt.Menu = NodeContextMenu;
                newElt.Toolbar = NodeToolStrip;
                newElt.Refresh();
                return newElt;
            }
            return null;
        }
    }
}
