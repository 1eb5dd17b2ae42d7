/*
 * Builds the toolbar buttons and context-menu entries for a device node and switches them on or
 * off each time the selected element changes. BuildToolBar and BulidContextMenu create the items
 * and put them into NodeToolStrip and NodeContextMenu. They attach most items to named commands
 * from CommandManager, and Dispose detaches the same pairs. OnSelectionChanged reads the selected
 * DataDevice (protocol, serial, template, S30 and EPro flags), its access rights and whether its
 * device proxy reports an initialized bridge, and turns these into Available flags.
 * OnChangeLanguage lets the base class translate first, then rewrites the texts of the items
 * created here.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Infrastructure;
using Studio.View.Module.General.TLV;
using Melrovex.Globalization;
using Studio.Settings;
using Studio.Security;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.NodeHelper
{
    public abstract class AbstractDeviceNodeHelper : AbstractEditableNodeWithUserDataFolderHelper
    {
        #region Protected membres

        protected ToolStripButton mAddPortTSB;
        protected ToolStripSeparator mAddPortSeparatorTSB;
        protected ToolStripButton mExtractTSB;
        protected ToolStripButton mSuperviseTSB;
        protected ToolStripSeparator mSeparatorTSB;

        protected ToolStripMenuItem mAddPortTSMI;
        protected ToolStripSeparator mAddPortSeparatorTSMI;
        /// <summary>
        /// Visible only when its drop-down holds at least one sub-item, and this class adds none
        /// itself, so its visibility depends on what other code puts there.
        /// </summary>
        protected ToolStripMenuItem mExtractTSMI;
        protected ToolStripMenuItem mSuperviseTSMI;
        protected ToolStripMenuItem mDisassociateDeviceTSMI;
        protected ToolStripSeparator mSeparatorTSMI;
        protected ToolStripMenuItem mPropagateTemplatesTSMI;
        protected ToolStripMenuItem mTemplateLinkTSMI;

        /// <summary>
        /// Every insertion is anchored on mAddPortTSMI, so subclasses may call this only after
        /// BulidContextMenu has created that item; before that the anchor is null.
        /// </summary>
        protected void InsertItemsIntoContextMenu(ToolStripItem[] items)
        {
            InsertItemsIntoContextMenu(mAddPortTSMI, items);
        }

        /// <summary>
        /// Returns true only when the element is compatible, has a DataDevice ancestor found by
        /// GetFirstParentByType, and DataFacade holds a proxy for that device whose
        /// IsBridgeInitialized is set. A null proxy, an element of another type, a missing device
        /// or an unregistered device all give false.
        /// </summary>
        protected bool IsBridgeInitialized(IElementProxy proxy)
        {
            if (proxy != null && IsCompatible(proxy.Data))
            {
                var device = proxy.Data.GetFirstParentByType<DataDevice>();
                // The Contains check comes before the indexer, so a device without a registered
                // proxy falls through to false.
                if (device != null && DataFacade.Proxies.Contains(device))
                {
                    return (DataFacade.Proxies[device] as Studio.Data.Library.Device.IDeviceProxy).IsBridgeInitialized;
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
                // Items are detached from their commands only on explicit disposal, and each
                // removal names the same command the item was added to. The safe-repository items
                // are inherited fields that this class only detaches.
                if (disposing)
                {
                    CommandManager.GetCommand("DeviceDownload").InvokerRemove(mExtractTSB);
                    CommandManager.GetCommand("DeviceControl2").InvokerRemove(mSuperviseTSB);

                    CommandManager.GetCommand("DeviceControl2").InvokerRemove(mSuperviseTSMI);
                    CommandManager.GetCommand("DisassociateDevice").InvokerRemove(mDisassociateDeviceTSMI);

                    CommandManager.GetCommand("SafeRepositoryBrowse").InvokerRemove(mSafeRepositoryBrowseTSMI);
                    CommandManager.GetCommand("SafeRepositorySend").InvokerRemove(mSafeRepositorySendTSMI);

                    CommandManager.GetCommand("PropagateTemplateFiles").InvokerRemove(mPropagateTemplatesTSMI);
                    CommandManager.GetCommand("TemplateManagement").InvokerRemove(mTemplateLinkTSMI);
                }
            }
            finally
            {
                // Runs in finally, so base disposal still happens even if one of the removals
                // above throws.
                base.Dispose(disposing);
            }
        }

        #endregion

        #region AbstractNodeHelper Members

        /// <summary>
        /// Matches nodes whose data type is DataDevice; Type.ToString gives the full type name
        /// including its namespace.
        /// </summary>
        public override string CompatibleType
        {
            get { return typeof(DataDevice).ToString(); }
        }

        protected override void BuildToolBar()
        {
            #region Create

            mAddPortTSB = new ToolStripButton();
            mAddPortSeparatorTSB = new ToolStripSeparator();
            mExtractTSB = new ToolStripButton();
            mSuperviseTSB = new ToolStripButton();
            mSeparatorTSB = new ToolStripSeparator();

            #endregion

            // mSendTSB is inherited and placed between the add-port separator and the extract
            // button. This class fills NodeToolStrip before base.BuildToolBar runs at the end of
            // the method.
            NodeToolStrip.Items.AddRange(new ToolStripItem[] { mAddPortTSB, mAddPortSeparatorTSB, mSendTSB, mExtractTSB, mSuperviseTSB, mSeparatorTSB });

            #region Apparences and behaviours

            mAddPortTSB.Name = "mAddPortTSB";
            mAddPortTSB.Text = LanguageResources.GetString("NewPort");
            mAddPortTSB.Image = Studio.View.Module.General.Properties.Resources.NewFolderHS;
            mAddPortTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mExtractTSB.Name = "mExtractTSB";
            mExtractTSB.Text = string.Format("{0}...", LanguageResources.GetString("Extract"));
            mExtractTSB.Image = Studio.View.Module.General.Properties.Resources.DownloadHS;
            mExtractTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mSuperviseTSB.Name = "mSuperviseTSB";
            mSuperviseTSB.Text = string.Format("{0}...", LanguageResources.GetString("SuperviseDevice"));
            mSuperviseTSB.Image = Studio.View.Module.General.Properties.Resources.gear_2;
            mSuperviseTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Attaching registers each button as an invoker of the named command; Dispose removes
            // the same pairs.
            CommandManager.GetCommand("DeviceDownload").InvokerAdd(mExtractTSB);
            CommandManager.GetCommand("DeviceControl2").InvokerAdd(mSuperviseTSB);

            #endregion

            base.BuildToolBar();
        }

        protected override void BulidContextMenu()
        {
            #region Create

            mAddPortTSMI = new ToolStripMenuItem();
            mAddPortSeparatorTSMI = new ToolStripSeparator();
            mExtractTSMI = new ToolStripMenuItem();
            mSuperviseTSMI = new ToolStripMenuItem();
            mDisassociateDeviceTSMI = new ToolStripMenuItem();
            mSeparatorTSMI = new ToolStripSeparator();
            mPropagateTemplatesTSMI = new ToolStripMenuItem();
            mTemplateLinkTSMI = new ToolStripMenuItem();

            #endregion

            #region Organization

            // The order of this array fixes the menu order: add port and its separator, the
            // inherited send and bulk-extract items, then extract, supervise, disassociate, the
            // two template items and a closing separator.
            NodeContextMenu.Items.AddRange(new ToolStripItem[] { mAddPortTSMI, mAddPortSeparatorTSMI, mSendTSMI, mExtractTSMI, mExtractAllRecordsTSMI, mExtractAllConfigurationsTSMI, mSuperviseTSMI, mDisassociateDeviceTSMI, mPropagateTemplatesTSMI, mTemplateLinkTSMI, mSeparatorTSMI });
            // The export-data-models item is inherited and may be null. It is appended only when
            // it exists, and its separator only in that case too.
            if (mExportDataModelsTSMI != null)
            {
                NodeContextMenu.Items.Add(mExportDataModelsTSMI);
                if (mDataModelsTSS != null)
                {
                    NodeContextMenu.Items.Add(mDataModelsTSS);
                }
            }

            #endregion

            #region Apparences and behaviours

            mAddPortTSMI.Name = "mAddPortTSMI";
            mAddPortTSMI.Text = LanguageResources.GetString("NewPort");
            mAddPortTSMI.Image = Studio.View.Module.General.Properties.Resources.NewFolderHS;

            mExtractTSMI.Name = "mExtractTSMI";
            mExtractTSMI.Text = LanguageResources.GetString("Extract") + "...";
            mExtractTSMI.Image = Studio.View.Module.General.Properties.Resources.DownloadHS;

            mSuperviseTSMI.Name = "mSuperviseTSMI";
            mSuperviseTSMI.Text = LanguageResources.GetString("SuperviseDevice") + "...";
            mSuperviseTSMI.Image = Studio.View.Module.General.Properties.Resources.gear_2;

            mDisassociateDeviceTSMI.Name = "mDisassociateDeviceTSMI";
            mDisassociateDeviceTSMI.Text = LanguageResources.GetString("Disassociate");
            mDisassociateDeviceTSMI.Image = Studio.View.Module.General.Properties.Resources.gear_2;

            mPropagateTemplatesTSMI.Name = "mPropagateTemplatesTSMI";
            mPropagateTemplatesTSMI.Text = LanguageResources.GetString("PropagateTemplates") + "...";

            mTemplateLinkTSMI.Name = "mTemplateLinkTSMI";
            mTemplateLinkTSMI.Text = LanguageResources.GetString("ManageDeviceBinding") + "...";

            // Supervise, disassociate and both template entries are attached to their commands
            // here and detached again in Dispose.
            CommandManager.GetCommand("DeviceControl2").InvokerAdd(mSuperviseTSMI);
            CommandManager.GetCommand("DisassociateDevice").InvokerAdd(mDisassociateDeviceTSMI);

            CommandManager.GetCommand("PropagateTemplateFiles").InvokerAdd(mPropagateTemplatesTSMI);
            CommandManager.GetCommand("TemplateManagement").InvokerAdd(mTemplateLinkTSMI);

            #endregion

            base.BulidContextMenu();
        }

        protected override void OnChangeLanguage()
        {
            // The base translation runs first. Each item created by this class then gets its text
            // again from LanguageResources, with the same "..." suffix it had at creation.
            base.OnChangeLanguage();

            #region Update the text of all menus and toolbars

            mAddPortTSB.Text = LanguageResources.GetString("NewPort");
            mAddPortTSMI.Text = LanguageResources.GetString("NewPort");

            mExtractTSB.Text = LanguageResources.GetString("Extract") + "...";
            mExtractTSMI.Text = LanguageResources.GetString("Extract") + "...";

            mSuperviseTSB.Text = LanguageResources.GetString("SuperviseDevice") + "...";
            mSuperviseTSMI.Text = LanguageResources.GetString("SuperviseDevice") + "...";

            mDisassociateDeviceTSMI.Text = LanguageResources.GetString("Disassociate");

            mPropagateTemplatesTSMI.Text = LanguageResources.GetString("PropagateTemplates") + "...";

            // Always writes the template wording; OnSelectionChanged switches it to the binding
            // wording when a non-template device is selected.
            mTemplateLinkTSMI.Text = LanguageResources.GetString("ManageDeviceBinding") + "...";

            #endregion
        }

        #endregion

        #region OnSelectionChanged

        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // These two inherited items are made visible before the base call, so whatever the
            // base method sets afterwards is their final state.
            mACChangeLevelTSB.Available = true;
            mACChangeLevelTSMI.Available = true;

            base.OnSelectionChanged(proxy);

            // Nothing below runs for a null or incompatible selection, so every item keeps the
            // state it had before.
            if (proxy != null && IsCompatible(proxy.Data))
            {
                bool accessible = Studio.Security.Tools.IsElementAccessible(proxy.Data);
                bool bridgeIsInitialized = IsBridgeInitialized(proxy);

                //Protocols state.
                bool isCei103 = false;
                // The flags stay false when the data is not a DataDevice. The device is then
                // treated as a non-template, non-S30, non-EPro device with no known protocol.
                bool isCei870 = false;
                bool mafs = false;
                bool isS30 = false;
                bool isEPro = false;
                bool isTemplate = false;
                DataDevice dataDevice = proxy.Data as DataDevice;
                if (dataDevice != null)
                {
                    isCei103 = dataDevice.ProtocolType == (int)ProtocolTypeEnum.CEI103;
                    isCei870 = dataDevice.ProtocolType == (int)ProtocolTypeEnum.IEC870_5_103;
                    // A device counts as having a usable serial only when Serial is non-empty and
                    // IgnoreSerial is off.
                    mafs = !string.IsNullOrEmpty(dataDevice.Serial) && !dataDevice.IgnoreSerial;
                    isS30 = dataDevice.IsS30Device;
                    isEPro = dataDevice.IsEProDevice;
                    isTemplate = dataDevice.IsTemplate;
                }

                // Send, bulk extraction and supervision each need access rights plus an
                // initialized bridge, and none is offered on a template device.
                mSendTSMI.Available = accessible && bridgeIsInitialized && !isTemplate;
                mSendTSB.Available = mSendTSMI.Available;

                mExtractAllRecordsTSMI.Available = accessible && bridgeIsInitialized && !isTemplate;
                mExtractAllConfigurationsTSMI.Available = mExtractAllRecordsTSMI.Available && !isTemplate;

                // The add-port entries are always hidden for device nodes, and their separators
                // follow them.
                mAddPortTSB.Available = false;
                mAddPortTSMI.Available = false;
                mAddPortSeparatorTSB.Available = mAddPortTSB.Available;
                mAddPortSeparatorTSMI.Available = mAddPortTSMI.Available;

                // Extract depends on its drop-down contents rather than on the bridge: with no
                // sub-items it is hidden on both the menu and the toolbar.
                mExtractTSMI.Available = accessible && mExtractTSMI.DropDownItems.Count > 0 && !isTemplate;
                mExtractTSB.Available = mExtractTSMI.Available;

                mSuperviseTSB.Available = accessible && bridgeIsInitialized && !isTemplate;
                mSuperviseTSMI.Available = mSuperviseTSB.Available;

                // On a template device, propagate is shown and the link entry reads
                // ManageDeviceBinding. On a regular device, propagate is hidden and the link entry
                // reads BindToTemplateDevice. S30 devices get no link entry either way.
                mPropagateTemplatesTSMI.Available = isTemplate;
                mTemplateLinkTSMI.Available = !isS30;
                mTemplateLinkTSMI.Text = isTemplate ? LanguageResources.GetString("ManageDeviceBinding") + "..." : LanguageResources.GetString("BindToTemplateDevice") + "...";

                mCopyAsTemplateTSMI.Available = !isTemplate && !isS30;

                // Example: a device that is accessible, has an initialized bridge, uses
                // ProtocolType CEI103, has a non-empty Serial with IgnoreSerial false and is not a
                // template gives true. Setting IgnoreSerial to true makes mafs false and hides the
                // entry.
                mDisassociateDeviceTSMI.Available = ((accessible && bridgeIsInitialized && (isCei870 || isCei103)) && mafs) && !isTemplate;

                // The separator is shown as soon as any one of the send, extract or supervise
                // entries is visible, and the toolbar separator follows the menu one.
                mSeparatorTSMI.Available = (mSendTSMI.Available || mExtractTSMI.Available || mExtractAllRecordsTSMI.Available || mExtractAllConfigurationsTSMI.Available || mSuperviseTSMI.Available || mSuperviseTSMI.Available);
                mSeparatorTSB.Available = mSeparatorTSMI.Available;

                // mDataModelsTSS is only touched when the export item exists. The separator is
                // hidden for both S30 and EPro devices, while the export item itself is hidden
                // only for S30.
                if (mExportDataModelsTSMI != null)
                {
                    mExportDataModelsTSMI.Available = !isS30;
                    mDataModelsTSS.Available = !isS30 && !isEPro;
                }

                // The safe-repository entries follow the application setting and are hidden for
                // S30 devices regardless of it.
                bool bSafeRepositoryEnabled = Studio.Settings.Properties.Settings.Default.SafeRepositoryEnabled;
                mSafeRepositoryBrowseTSMI.Available = bSafeRepositoryEnabled && !isS30;
                mSafeRepositorySendTSMI.Available = bSafeRepositoryEnabled && !isS30;
                mSafeRepositorySeparator.Available = bSafeRepositoryEnabled && !isS30;
            }
        }

        #endregion
    }
}
