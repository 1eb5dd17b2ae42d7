/*
 * Adapts the IEC 61850 Ed2 folder node helper for IEC 103 by wrapping an element's folder proxy in
 * an IEC 103 TLV element that carries the node's menu and toolbar, extending the compatible type
 * string, and showing a log-extraction menu item.
 */
using Studio.Data.Library;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;
using System.Globalization;
using System.Windows.Forms;
using Studio.Data.Model;
using Studio.Infrastructure;

namespace Studio.View.Module.IEC103.NodesHelpers
{
    public class IEC103IEC61850Ed2FolderNodeHelper : IEC61850Ed2FolderNodeHelper
    {
        public override TLVElement CreateTLVElement(IElement element)
        {           
            // The as cast yields null when the created proxy is not an Ed2 folder proxy, and the
            // method then returns null.
            IEC61850Ed2FolderProxy folderProxy = DataFacade.CreateProxy(element) as IEC61850Ed2FolderProxy;
            if (folderProxy != null)
            { 
                IEC103IEC61850Ed2FolderTLVElement folderElement = new IEC103IEC61850Ed2FolderTLVElement(folderProxy)
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };
                folderElement.Refresh();
                return folderElement;
            }
            return null;
        }        

        public override string CompatibleType
        {
            get 
            {
                // Appends ",3" to the base value using invariant formatting, so a base value of
                // "A" gives "A,3".
                return string.Format(CultureInfo.InvariantCulture, "{0},{1}", base.CompatibleType, 3);
            }
        }

        protected override void BulidContextMenu()
        {
            base.BulidContextMenu();

            mExtractLogTSMI.Visible = true;
            CommandManager.GetCommand("ExtractIEC61850Log").InvokerAdd(mExtractLogTSMI);
        }
    }
}
