/*
 * Adds an IEC 103 Properties item to the settings document context menu and adjusts the base
 * items. The constructor appends the item once, after a separator. RunTask records the device sent
 * with an iccSetDevice command. Refresh uses that device to enable extract and send, and shows
 * Properties only when exactly one node carrying a setting is selected. ChangeLanguage re-reads
 * the item's text from the resource manager.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.View.Module.Document.SettingsDocumentMenus.Params;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.View.Module.IEC103.Documents.Settings.View;
using Studio.View.Module.IEC103.Properties;
using Studio.Data.Driver.Iec103;
using Studio.Data.Model.Configuration;
using IEC103DotNetDriver.File;

namespace Studio.View.Module.Document.SettingsDocumentMenus
{
    public class IEC103SettingsDocumentContextMenu : SettingsDocumentContextMenu
    {
        public IEC103SettingsDocumentContextMenu(IContainer cmParentComponent, SettingsDocumentContextEvents eventsSource)
            :base(cmParentComponent, eventsSource)
        {
            InitalizeIEC103ShowPropertiesMenu(eventsSource);
        }

        /// <summary>
        /// Stays null until RunTask receives an iccSetDevice command whose first parameter is a
        /// DataDevice.
        /// </summary>
        private DataDevice mDevice = null;


        private ToolStripSeparator mStripSeparator;
        private ToolStripMenuItem mElementTSIShowProperties;

        private void InitalizeIEC103ShowPropertiesMenu(SettingsDocumentContextEvents eventsSource)
        {
            // The guard keeps a second call from adding the separator and item again.
            if (mElementTSIShowProperties == null)
            {
                mElementTSIShowProperties = new ToolStripMenuItem();
                mStripSeparator = new ToolStripSeparator();

                //mElementTSIShowProperties
                mElementTSIShowProperties.Name = "mElementShowProperties";
                mElementTSIShowProperties.Text = "Properties";
                mElementTSIShowProperties.Image = Resources.PropertiesHS;
                mElementTSIShowProperties.Click += ((IEC103SettingsDocumentContextEvents)eventsSource).mElementTSIShowProperties_Click;
                // LButton, MButton and Back combine to the value of Keys.Enter, so with Alt this
                // matches the displayed Alt+Enter.
                mElementTSIShowProperties.ShortcutKeys = ((Keys)(Keys.LButton | Keys.MButton | Keys.Back | Keys.Alt));
                mElementTSIShowProperties.ShortcutKeyDisplayString = "Alt+Enter";

                // Inserting at Items.Count appends, so the separator and Properties come after
                // every base item.
                Items.Insert(Items.Count, mStripSeparator);
                Items.Insert(Items.Count, mElementTSIShowProperties);

                // Replaces the placeholder "Properties" text with the localized string.
                ChangeLanguage(LanguageResources.Manager);
            }
        }

        public override void Refresh(SettingsDocumentTreeListView treeListView, SettingsDocumentPresenter presenter)
        {
            base.Refresh(treeListView, presenter);

            // mDevice is only set by RunTask for an iccSetDevice command, so until then extract
            // and send keep the base state.
            if(mDevice != null)
            {
                // Extract and send are disabled while the device allows file transfer mode
                // operations.
                mElementTSIExtract.Enabled = !mDevice.AllowFileTransferModeOperations;
                mElementTSISend.Enabled = !mDevice.AllowFileTransferModeOperations;
            }


            // Only the first selected node is inspected, and more than one selected node hides
            // Properties.
            List<TreeNodeAdv> nodes = new List<TreeNodeAdv>(treeListView.SelectedNodes);

            bool selected = nodes.Count > 0;
            bool enabled = false;
            bool multipleNodes = nodes.Count > 1;

            if (selected)
            {
                SettingsDocumentItem item = nodes[0].Tag as SettingsDocumentItem;
                Studio.Data.Driver.ISetting setting = null;
                if (item != null)
                {
                    setting = item.Tag as Studio.Data.Driver.ISetting;
                }

                if (setting != null)
                {
                    _ = setting.Enabled;
                }
                else
                {
                    // Set only when the first selected node has no ISetting behind it, either
                    // because its Tag is not a SettingsDocumentItem or because the item holds no
                    // setting.
                    enabled = true;
                }
            }

            // Properties and its separator show only for exactly one selected node whose item
            // carries a setting.
            mElementTSIShowProperties.Available = mStripSeparator.Available = !enabled && !multipleNodes && selected;
        }

        /// <summary>
        /// Changes the language in this page.
        /// </summary>
        /// <param name="rm">
        /// The new resource manager.
        /// </param>
        public override void ChangeLanguage(IResourceManager rm)
        {
            base.ChangeLanguage(rm);

            //mElementTSIShowProperties
            if (mElementTSIShowProperties != null)
            {
                mElementTSIShowProperties.Text = rm.GetString("Properties");
            }
        }

        public override void RunTask(SettingsDocumentContextParams contextParams)
        {
            IEC103SettingsDocumentContextParams parameters = contextParams as IEC103SettingsDocumentContextParams;
            if (parameters != null)
            {
                if (parameters.ContextCommand == IEC103SettingsDocumentContextParams.IEC103ContextCommand.iccSetDevice)
                {
                    // With no parameters the stored device is left as is. A first parameter that
                    // is not a DataDevice clears it to null.
                    if (parameters.ContextParamsCollection.Count > 0)
                    {
                        mDevice = parameters.ContextParamsCollection[0] as DataDevice;
                    }
                }
            }

            // Every task, including iccSetDevice, is still passed to the base menu.
            base.RunTask(contextParams);
        }
    }
}
