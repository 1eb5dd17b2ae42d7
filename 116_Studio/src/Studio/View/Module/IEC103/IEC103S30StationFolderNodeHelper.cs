/*
 * Handles the S30 station folder node. Matching elements are wrapped in an
 * IEC103S30StationFolderTLVElement that holds the node's menu and toolbar. On selection, the add
 * new file entry is hidden from both the menu and the toolbar, and the rest of the shared file
 * folder behaviour is kept.
 */
#region Namespace(s)

using System.Globalization;
using Studio.Data.Driver.Iec103;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.TLV.Elements;

#endregion

namespace Studio.View.Module.IEC103
{
    public class IEC103S30StationFolderNodeHelper : AbstractExFileFolderNodeHelper
    {
        #region Implementation of IRecentElementNodeHelper

        /// <summary>
        /// The result is the base type string followed by ",20,3"; a base of "P" yields "P,20,3".
        /// </summary>
        public override string CompatibleType => string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", base.CompatibleType, 20, 3);

        public override TLVElement CreateTLVElement(IElement element)
        {
            var proxy = DataFacade.CreateProxy(element) as Iec103S30StationFolderProxy;

            if (proxy != null)
            {
                var tlvElement = new IEC103S30StationFolderTLVElement(proxy)
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };

                tlvElement.Refresh();

                return tlvElement;
            }

            return null;
        }

        #endregion

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            // Contextmenu
            mAddNewFileTSB.Available = false;
            // The hide comes after base, so the base selection handling does not undo it.
            mAddNewFileTSMI.Available = false;
        }
    }
}
