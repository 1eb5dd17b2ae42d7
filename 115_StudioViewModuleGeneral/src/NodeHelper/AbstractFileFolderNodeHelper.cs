/*
 * Base helper for folder nodes that hold files. It adds an Add Existing File button and menu
 * entry, each followed by a separator, attaches them to the NodeAddExistingFile command and
 * detaches them on disposal. Subclasses place their own items through four insert helpers: two
 * anchor on the add-existing items and two on the separators, so they work only after the base
 * builders have run. OnSelectionChanged sets visibility from access rights and, for CEI103 and
 * IEC870_5_103 folders, from whether the owning device's proxy supports both model and type. It
 * also updates the inherited safe-repository entries.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.View.Module.General.TLV;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Settings;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.NodeHelper
{
    public abstract class AbstractFileFolderNodeHelper : AbstractNodeHelper
    {
        #region Protected Members

        protected ToolStripButton mAddExistingFileTSB;
        protected ToolStripSeparator mAddExistingSeparatorTSB;

        protected ToolStripMenuItem mAddExistingFileTSMI;
        protected ToolStripSeparator mAddExistingSeparatorTSMI;

        /// <summary>
        /// Anchors new toolbar items on the add-existing button, which stays null until
        /// BuildToolBar has run.
        /// </summary>
        protected void InsertItemsIntoToolBar(ToolStripItem[] items)
        {
            InsertItemsIntoToolBar(mAddExistingFileTSB, items);
        }

        protected void InsertItemsIntoContextMenu(ToolStripItem[] items)
        {
            InsertItemsIntoContextMenu(mAddExistingFileTSMI, items);
        }

        /// <summary>
        /// The custom variants anchor on the separators instead; the disturbances folder helper
        /// uses them to place its extraction items.
        /// </summary>
        protected void InsertCustomItemsIntoToolBar(ToolStripItem[] items)
        {
            InsertItemsIntoToolBar(mAddExistingSeparatorTSB, items);
        }

        protected void InsertCustomItemsIntoContextMenu(ToolStripItem[] items)
        {
            InsertItemsIntoContextMenu(mAddExistingSeparatorTSMI, items);
        }

        /// <summary>
        /// Gives false unless the element is compatible, has a DataDevice ancestor, and DataFacade
        /// holds a proxy for that device with IsBridgeInitialized set.
        /// </summary>
        protected bool IsBridgeInitialized(IElementProxy proxy)
        {
            if (proxy != null && IsCompatible(proxy.Data))
            {
                var device = proxy.Data.GetFirstParentByType<DataDevice>();
                if (device != null && DataFacade.Proxies.Contains(device))
                {
                    return (DataFacade.Proxies[device] as IDeviceProxy).IsBridgeInitialized;
                }
            }
            return false;
        }

        #endregion

        #region Dispose

        protected override void Dispose(bool disposing)
        {
            try
            {
                // Detaches the two command-bound items, then disposes all four items this class
                // created.
                if (disposing)
                {
                    CommandManager.GetCommand("NodeAddExistingFile").InvokerRemove(mAddExistingFileTSB);
                    CommandManager.GetCommand("NodeAddExistingFile").InvokerRemove(mAddExistingFileTSMI);

                    mAddExistingFileTSB.Dispose();
                    mAddExistingSeparatorTSB.Dispose();
                    mAddExistingFileTSMI.Dispose();
                    mAddExistingSeparatorTSMI.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        #endregion

        #region AbstractElementHelper Members

        /// <summary>
        /// Matches any DataFileFolder node; subclasses narrow this by appending a folder kind.
        /// </summary>
        public override string CompatibleType
        {
            get { return typeof(DataFileFolder).ToString(); }
        }

        protected override void BuildToolBar()
        {
            #region Create

            mAddExistingFileTSB = new ToolStripButton();
            mAddExistingSeparatorTSB = new ToolStripSeparator();

            #endregion

            #region Organization

            // Only the two items of this class go into NodeToolStrip before base.BuildToolBar runs
            // at the end.
            NodeToolStrip.Items.AddRange(new ToolStripItem[] { mAddExistingFileTSB, mAddExistingSeparatorTSB });

            #endregion

            #region Apparences and behaviours

            mAddExistingFileTSB.Name = "mAddExistingFileTSB";
            mAddExistingFileTSB.Text = string.Format("{0}...", LanguageResources.GetString("ExistingFile"));
            mAddExistingFileTSB.Image = Studio.View.Module.General.Properties.Resources.MoveToFolderHS;
            mAddExistingFileTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mAddExistingSeparatorTSB.Name = "mAddExistingSeparatorTSB";

            CommandManager.GetCommand("NodeAddExistingFile").InvokerAdd(mAddExistingFileTSB);

            base.BuildToolBar();
            #endregion
        }

        protected override void BulidContextMenu()
        {
            #region Create

            mAddExistingFileTSMI = new ToolStripMenuItem();
            mAddExistingSeparatorTSMI = new ToolStripSeparator();

            #endregion

            #region Organization

            NodeContextMenu.Items.AddRange(new ToolStripItem[] { mAddExistingFileTSMI, mAddExistingSeparatorTSMI });

            #endregion

            #region Apparences and behaviours

            mAddExistingFileTSMI.Name = "mAddExistingFileTSMI";
            mAddExistingFileTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExistingFile"));
            mAddExistingFileTSMI.Image = Studio.View.Module.General.Properties.Resources.MoveToFolderHS;

            mAddExistingSeparatorTSMI.Name = "mAddExistingSeparatorTSMI";

            CommandManager.GetCommand("NodeAddExistingFile").InvokerAdd(mAddExistingFileTSMI);

            base.BulidContextMenu();
            #endregion
        }

        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();

            #region Update the text of all menus and toolbars

            mAddExistingFileTSMI.Text = string.Format("{0}...", LanguageResources.GetString("ExistingFile"));
            // The toolbar copies the menu text, so both read the same.
            mAddExistingFileTSB.Text = mAddExistingFileTSMI.Text;

            #endregion
        }

        #endregion

        #region OnSelectionChanged

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // Made visible before the base call, so the base method decides their final state.
            mACChangeLevelTSB.Available = true;
            mACChangeLevelTSMI.Available = true;

            base.OnSelectionChanged(proxy);

            if (proxy != null && IsCompatible(proxy.Data))
            {
                DataFileFolder dataFileFolder = proxy.Data as DataFileFolder;

                // Defaults to true, so a folder that is not a DataFileFolder, has no device
                // ancestor, or whose device has no IDeviceProxy is not held back by device
                // support.
                bool deviceAvailability = true;
                if (dataFileFolder != null)
                {
                    bool deviceBridgeInitialized = true;
                    bool isCEI870orCEI103 = (dataFileFolder.ProtocolType == (int)ProtocolTypeEnum.CEI103 || dataFileFolder.ProtocolType == (int)ProtocolTypeEnum.IEC870_5_103);
                    var device = proxy.Data.GetFirstParentByType<DataDevice>();

                    if (device != null)
                    {
                        IDeviceProxy deviceProxy = DataFacade.Proxies[device] as IDeviceProxy;
                        if (deviceProxy != null)
                        {
                            deviceBridgeInitialized = deviceProxy.IsModelSupported && deviceProxy.IsTypeSupported;
                        }

                        // Safe-repository visibility is updated only when a parent device exists;
                        // otherwise it keeps its previous state.
                        bool bSafeRepositoryEnabled = Studio.Settings.Properties.Settings.Default.SafeRepositoryEnabled;
                        mSafeRepositoryAddTSMI.Available = bSafeRepositoryEnabled && !device.IsS30Device;
                        mSafeRepositorySeparator.Available = bSafeRepositoryEnabled && !device.IsS30Device;
                        
                    }
                    // Device support only matters for CEI103 and IEC870_5_103 folders. Example: a
                    // CEI103 folder whose device proxy has IsModelSupported true but
                    // IsTypeSupported false gives false, which hides and disables Add Existing
                    // File.
                    deviceAvailability = (isCEI870orCEI103) ? deviceBridgeInitialized : true;
                }

                bool accessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);

                mAddExistingFileTSMI.Available = deviceAvailability & accessible;
                mAddExistingFileTSB.Available = deviceAvailability & accessible;
                mAddExistingFileTSMI.Enabled = mAddExistingFileTSMI.Available;
                mAddExistingFileTSB.Enabled = mAddExistingFileTSB.Available;

                // The safe-repository add entry and its separator are enabled exactly when Add
                // Existing File is, even though their visibility is decided separately.
                mSafeRepositoryAddTSMI.Enabled = mAddExistingFileTSMI.Enabled;
                mSafeRepositorySeparator.Enabled = mAddExistingFileTSMI.Enabled;

                mAddExistingSeparatorTSB.Available = deviceAvailability & accessible;
                mAddExistingSeparatorTSMI.Available = deviceAvailability & accessible;
            }
        }

        #endregion
    }
}
