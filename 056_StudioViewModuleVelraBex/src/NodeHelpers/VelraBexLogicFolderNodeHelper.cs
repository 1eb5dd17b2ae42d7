/*
 * Handles EPro logic folders. The compatible type is built from the DataFileFolder type name, the
 * literal "23" and the EPro value, not from the base type. Matching elements become
 * EProLogicFolderTLVElement nodes that use this helper's menu and toolbar.
 */
using Studio.View.Module.General.NodeHelper;
using Studio.Data.Library;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System.Globalization;

namespace Studio.View.Module.VelraBex.NodeHelpers
{
    class VelraBexLogicFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        public override string CompatibleType
        {
            get
            {
                return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", typeof(DataFileFolder).ToString(), "23", Data.Model.EProProtocol.EPro);
            }
        }

        public override TLVElement CreateTLVElement(IElement element)
        {
            IElementProxy proxy = DataFacade.CreateProxy(element);
            // Any proxy that is not an AbstractFileFolderProxy gives null, and no element is
            // built.
            if (proxy is AbstractFileFolderProxy)
            {
                EProLogicFolderTLVElement newElt = new EProLogicFolderTLVElement((AbstractFileFolderProxy)proxy);
                newElt.Menu = NodeContextMenu;
                newElt.Toolbar = NodeToolStrip;
                newElt.Refresh();
                return newElt;
            }
            return null;
        }
    }
}
