/*
 * Adds a New File entry to the file-folder node's toolbar and context menu and binds both items to
 * the NodeAddFile command. Each builder calls the base builder first, because the inherited insert
 * helpers anchor on items the base creates. The new item is shown and enabled only when the
 * element is accessible and the proxy of its owning device reports a supported model.
 */
using System.Windows.Forms;
using Studio.Infrastructure;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.NodeHelper
{
    public abstract class AbstractExFileFolderNodeHelper : AbstractFileFolderNodeHelper
    {
        #region Protected membres
        protected ToolStripMenuItem mAddNewFileTSMI;
        protected ToolStripButton mAddNewFileTSB;
        #endregion

        #region Dispose
        protected override void Dispose(bool disposing)
        {
            try
            {
                // Detaches each item from the command before disposing it; base disposal runs in
                // finally even if this throws.
                if (disposing)
                {
                    CommandManager.GetCommand("NodeAddFile").InvokerRemove(mAddNewFileTSB);
                    CommandManager.GetCommand("NodeAddFile").InvokerRemove(mAddNewFileTSMI);

                    mAddNewFileTSB.Dispose();
                    mAddNewFileTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion

        #region Toolbars
        protected override void BuildToolBar()
        {
            // Runs first so that mAddExistingFileTSB, the anchor used by InsertItemsIntoToolBar,
            // already exists.
            base.BuildToolBar();

            mAddNewFileTSB = new ToolStripButton();

            mAddNewFileTSB.Name = "mAddNewFileTSB";
            mAddNewFileTSB.Text = LanguageResources.GetString("NewFile");
            mAddNewFileTSB.Image = Studio.View.Module.General.Properties.Resources.NewDocumentHS;
            mAddNewFileTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            InsertItemsIntoToolBar(new ToolStripItem[] { mAddNewFileTSB });
            
            CommandManager.GetCommand("NodeAddFile").InvokerAdd(mAddNewFileTSB);
        }
        #endregion

        #region Context menu
        protected override void BulidContextMenu()
        {
            // Same order as the toolbar: the base creates mAddExistingFileTSMI, which
            // InsertItemsIntoContextMenu anchors on.
            base.BulidContextMenu();

            mAddNewFileTSMI = new ToolStripMenuItem();

            mAddNewFileTSMI.Name = "mAddNewFileTSMI";
            mAddNewFileTSMI.Text = LanguageResources.GetString("NewFile");
            mAddNewFileTSMI.Image = Studio.View.Module.General.Properties.Resources.NewDocumentHS;
            
            InsertItemsIntoContextMenu(new ToolStripItem[] { mAddNewFileTSMI });
            
            CommandManager.GetCommand("NodeAddFile").InvokerAdd(mAddNewFileTSMI);
        }
        #endregion

        #region LanguageManager
        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();

            //For each control, translate the title.
            mAddNewFileTSB.Text = LanguageResources.GetString("NewFile");
            // The menu text copies the toolbar text, so both stay identical after a language
            // switch.
            mAddNewFileTSMI.Text = mAddNewFileTSB.Text;
        }
        #endregion

        #region OnSelectionChanged
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            base.OnSelectionChanged(proxy);

            if (proxy != null && IsCompatible(proxy.Data))
            {
                bool isAccessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);
                // This flag takes the device proxy's IsModelSupported value. It stays false when
                // there is no DataDevice ancestor or no proxy is registered for it.
                bool bridgeIsInitialized = false;
                var device = proxy.Data.GetFirstParentByType<DataDevice>();
                if (device != null && DataFacade.Proxies.Contains(device))
                {
                    bridgeIsInitialized = (DataFacade.Proxies[device] as Studio.Data.Library.Device.IDeviceProxy).IsModelSupported;
                }

                // The non-short-circuit & gives the same result as && here. Enabled mirrors
                // Available, so a hidden item is also disabled.
                mAddNewFileTSB.Available = isAccessible & bridgeIsInitialized;
                mAddNewFileTSMI.Available = isAccessible & bridgeIsInitialized;
                mAddNewFileTSB.Enabled = mAddNewFileTSB.Available;
                mAddNewFileTSMI.Enabled = mAddNewFileTSMI.Available;
            }
        }
        #endregion
    }
}
