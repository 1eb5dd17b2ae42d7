/*
 * Node helper for the disturbances kind of file folder. It registers for DataFileFolder nodes of
 * that kind and wraps a DisturbancesFolderProxy in a DisturbancesFolderTLVElement that shares this
 * helper's menu and toolbar. It also adds an Extract Disturbances button and menu entry at the
 * inherited add-existing separators. Both builders call the base first, because the insertion
 * helpers anchor on separators the base creates.
 */
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.FileFolder;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System.Globalization;

namespace Studio.View.Module.General.NodeHelper
{
    public class DisturbancesFolderNodeHelper : AbstractFileFolderNodeHelper
    {
        #region Protected members

        protected ToolStripButton mExtractDisturbancesTSB;
        protected ToolStripMenuItem mExtractDisturbancesTSMI;

        #endregion

        #region Dispose

        protected override void Dispose(bool disposing)
        {
            try
            {
                // Disposes only the two items created here; base disposal follows in finally.
                if (disposing)
                {
                    mExtractDisturbancesTSB.Dispose();
                    mExtractDisturbancesTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #endregion

        #region AbstractNodeHelper Members

        public override string CompatibleType
        {
            // Produces "<DataFileFolder type name>,<integer value of
            // FileFolderEnum.Disturbances>"; InvariantCulture keeps the number free of
            // culture-specific formatting.
            get { return string.Format(CultureInfo.InvariantCulture,"{0},{1}", base.CompatibleType, (int)FileFolderEnum.Disturbances); }
        }

        public override TLVElement CreateTLVElement(IElement element)
        {
            // Returns null when the created proxy is not a DisturbancesFolderProxy, so this helper
            // builds no element for other folder kinds.
            var folder = DataFacade.CreateProxy(element) as DisturbancesFolderProxy;
            if (folder != null)
            {
                // Every node created here shares this helper's single NodeContextMenu and
                // NodeToolStrip instances, and is refreshed before it is returned.
                var node = new DisturbancesFolderTLVElement(folder) { Menu = NodeContextMenu, Toolbar = NodeToolStrip };
                node.Refresh();
                return node;
            }

            return null;
        }

        protected override void BuildToolBar()
        {
            // Must run first: it creates mAddExistingSeparatorTSB, the anchor used by
            // InsertCustomItemsIntoToolBar.
            base.BuildToolBar();

            mExtractDisturbancesTSB = new ToolStripButton();

            mExtractDisturbancesTSB.Name = "mExtractDisturbancesTSB";
            mExtractDisturbancesTSB.Text = LanguageResources.GetString("ExtractDisturbances");
            mExtractDisturbancesTSB.Image = Studio.View.Module.General.Properties.Resources.DownloadHS;
            mExtractDisturbancesTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            InsertCustomItemsIntoToolBar(new ToolStripItem[] { mExtractDisturbancesTSB });
        }

        protected override void BulidContextMenu()
        {
            // The base creates mAddExistingSeparatorTSMI, which InsertCustomItemsIntoContextMenu
            // anchors on.
            base.BulidContextMenu();

            mExtractDisturbancesTSMI = new ToolStripMenuItem();

            mExtractDisturbancesTSMI.Name = "mExtractDisturbancesTSMI";
            mExtractDisturbancesTSMI.Text = LanguageResources.GetString("ExtractDisturbances");
            mExtractDisturbancesTSMI.Image = Studio.View.Module.General.Properties.Resources.DownloadHS;

            InsertCustomItemsIntoContextMenu(new ToolStripItem[] { mExtractDisturbancesTSMI });
        }

        protected override void OnChangeLanguage()
        {
            // The base texts are refreshed first, then both extraction items are read again from
            // LanguageResources.
            base.OnChangeLanguage();

            mExtractDisturbancesTSB.Text = LanguageResources.GetString("ExtractDisturbances");
            mExtractDisturbancesTSMI.Text = LanguageResources.GetString("ExtractDisturbances");
        }
        #endregion
    }
}
