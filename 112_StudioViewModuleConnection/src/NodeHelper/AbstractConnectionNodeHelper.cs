/*
 * Builds the toolbar and context menu shared by connection nodes in the tree view, and keeps their
 * state in step with the selected node. BuildToolBar and BulidContextMenu create the items and
 * bind each one to a named command through CommandManager. They then let the base class add its
 * own items, remove the explore item and move delete to the connection-specific command.
 * OnSelectionChanged first hides dial, hang-up, connect and disconnect so subclasses can reveal
 * only the ones their type supports, then sets test, set-default and edit state from the
 * connection and its device. Dispose unbinds the items from their commands.
 */
using System;

using System.Windows.Forms;

using Studio.Data.Model;
using Studio.Data.Library;

using Studio.View.Library;

using Melrovex.Globalization;

using Studio.Infrastructure;

using Studio.Security;

using Studio.View.Module.General.NodeHelper;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Connection.NodeHelper
{
    /// <summary>
    /// Every subclass shown overrides CompatibleType; the direct subclasses also build their own
    /// tree-list element and move the edit items from the generic modify command to a type-specific
    /// one.
    /// </summary>
    public abstract class AbstractConnectionNodeHelper : AbstractEditableNodeHelper
    {
        #region Fields
        /// <summary>
        /// Subclasses read and toggle the protected items in their OnSelectionChanged overrides;
        /// only this class touches the private ones.
        /// </summary>
        protected ToolStripMenuItem mTestTSMI;
        protected ToolStripMenuItem mDialTSMI;
        protected ToolStripMenuItem mHangUpTSMI;
        protected ToolStripButton mTestTSB;
        protected ToolStripSeparator mSecondSeparatorTSMI;
        protected ToolStripMenuItem mConnectTSMI;
        protected ToolStripMenuItem mDisconnectTSMI;
        /// <summary>
        /// These separators follow the test item's availability, so a separator never shows next to
        /// a hidden test item.
        /// </summary>
        private ToolStripSeparator mSeparatorTSMI;
        private ToolStripSeparator mSeparatorTSB;
        private ToolStripMenuItem mSetDefaultTSMI;
        private ToolStripButton mSetDefaultTSB;
        #endregion

        #region Methods
        /// <summary>
        /// The test and set-default buttons are added to NodeToolStrip before base.BuildToolBar
        /// runs, and are bound to the ConnectionTest and NodeSetDefaultConnection commands.
        /// </summary>
        protected override void BuildToolBar()
        {
            mTestTSB = new ToolStripButton();
            mSeparatorTSB = new ToolStripSeparator();
            mSetDefaultTSB = new ToolStripButton();

            NodeToolStrip.Items.AddRange(new ToolStripItem[] { mTestTSB, mSeparatorTSB, mSetDefaultTSB });

            mTestTSB.Name = "mTestTSB";
            mTestTSB.Text = LanguageResources.GetString("TestConnection");
            mTestTSB.Image = Properties.Resources.Gear2;
            // An image-only button does not draw its Text; ToolStripButton's default AutoToolTip
            // shows that text as the tooltip instead, which is why OnChangeLanguage still
            // refreshes it.
            mTestTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            mSetDefaultTSB.Name = "mSetDefaultTSB";
            mSetDefaultTSB.Text = LanguageResources.GetString("SetAsDefault");
            mSetDefaultTSB.Image = Properties.Resources.PushpinHS;
            mSetDefaultTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            CommandManager.GetCommand("ConnectionTest").InvokerAdd(mTestTSB);
            CommandManager.GetCommand("NodeSetDefaultConnection").InvokerAdd(mSetDefaultTSB);

            // The lines after this act on mExploreTSB, mEditTSB and mDeleteTSB from the base
            // class, so they must follow this call.
            base.BuildToolBar();

            // The explore button is taken off the strip for connection nodes.
            NodeToolStrip.Items.Remove(mExploreTSB);
            mEditTSB.Text = LanguageResources.GetString("Edit");

            // Delete is unbound from the generic NodeDelete command and bound to
            // ConnectionNodeDelete, so clicking it runs the connection-specific command; Dispose
            // removes this binding again.
            CommandManager.GetCommand("NodeDelete").InvokerRemove(mDeleteTSB);
            CommandManager.GetCommand("ConnectionNodeDelete").InvokerAdd(mDeleteTSB);
        }

        /// <summary>
        /// This follows the same pattern as BuildToolBar; AddRange gives the order connect,
        /// disconnect, test, separator, dial, hang-up, second separator, set-default.
        /// </summary>
        protected override void BulidContextMenu()
        {
            mTestTSMI = new ToolStripMenuItem();
            mDialTSMI = new ToolStripMenuItem();
            mHangUpTSMI = new ToolStripMenuItem();
            mSeparatorTSMI = new ToolStripSeparator();

            mConnectTSMI = new ToolStripMenuItem();
            mDisconnectTSMI = new ToolStripMenuItem();
            mSecondSeparatorTSMI = new ToolStripSeparator();
            mSetDefaultTSMI = new ToolStripMenuItem();

            NodeContextMenu.Items.AddRange(new ToolStripItem[] { mConnectTSMI, mDisconnectTSMI, mTestTSMI,
                                                                 mSeparatorTSMI, mDialTSMI, mHangUpTSMI, 
                                                                 mSecondSeparatorTSMI,mSetDefaultTSMI});

            mTestTSMI.Name = "mTestTSMI";
            mTestTSMI.Text = LanguageResources.GetString("TestConnection");
            mTestTSMI.Image = Properties.Resources.Gear2;

            mSetDefaultTSMI.Name = "mSetDefaultTSMI";
            mSetDefaultTSMI.Text = LanguageResources.GetString("SetAsDefault");
            mSetDefaultTSMI.Image = Properties.Resources.PushpinHS;

            mDialTSMI.Name = "mDialTSMI";
            mDialTSMI.Text = LanguageResources.GetString("Dial");

            mHangUpTSMI.Name = "mHangUpTSMI";
            mHangUpTSMI.Text = LanguageResources.GetString("HangUp");

            mConnectTSMI.Name = "mConnectTSMI";
            mConnectTSMI.Text = LanguageResources.GetString("Connect");

            mDisconnectTSMI.Name = "mDisconnectTSMI";
            mDisconnectTSMI.Text = LanguageResources.GetString("Disconnect");

            // Connect, Disconnect, Dial and HangUp are bound only in the menu; whether they appear
            // is decided per selection by the subclass overrides.
            CommandManager.GetCommand("ConnectionTest").InvokerAdd(mTestTSMI);
            CommandManager.GetCommand("NodeSetDefaultConnection").InvokerAdd(mSetDefaultTSMI);
            CommandManager.GetCommand("Dial").InvokerAdd(mDialTSMI);
            CommandManager.GetCommand("HangUp").InvokerAdd(mHangUpTSMI);
            CommandManager.GetCommand("Connect").InvokerAdd(mConnectTSMI);
            CommandManager.GetCommand("Disconnect").InvokerAdd(mDisconnectTSMI);

            // As in BuildToolBar, the explore removal and delete rebinding act on base items and
            // must follow this call.
            base.BulidContextMenu();
            NodeContextMenu.Items.Remove(mExploreTSMI);
            mEditTSMI.Text = LanguageResources.GetString("Edit");

            CommandManager.GetCommand("NodeDelete").InvokerRemove(mDeleteTSMI);
            CommandManager.GetCommand("ConnectionNodeDelete").InvokerAdd(mDeleteTSMI);
        }

        /// <summary>
        /// This re-reads every localized text set by the two build methods. It runs after the base
        /// update, so the "Edit" text set here replaces whatever the base assigns to the edit
        /// items.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            base.OnChangeLanguage();
            mTestTSMI.Text = LanguageResources.GetString("TestConnection");
            mDialTSMI.Text = LanguageResources.GetString("Dial");
            mHangUpTSMI.Text = LanguageResources.GetString("HangUp");
            mConnectTSMI.Text = LanguageResources.GetString("Connect");
            mDisconnectTSMI.Text = LanguageResources.GetString("Disconnect");

            mTestTSB.Text = LanguageResources.GetString("TestConnection");
            mSetDefaultTSB.Text = LanguageResources.GetString("SetAsDefault");
            mSetDefaultTSMI.Text = LanguageResources.GetString("SetAsDefault");
            mEditTSMI.Text = LanguageResources.GetString("Edit");
            mEditTSB.Text = LanguageResources.GetString("Edit");
        }
        /// <summary>
        /// Returns true only when the proxy is non-null and compatible, its element has a
        /// DataDevice ancestor, that device has a proxy in DataFacade.Proxies, and that proxy
        /// reports IsBridgeInitialized; any missing link yields false. The cast to IDeviceProxy
        /// throws if the registered proxy is another type.
        /// </summary>
        protected bool IsBridgeInitialized(IElementProxy proxy)
        {
            if(proxy != null)
            {
                if(IsCompatible(proxy.Data))
                {
                DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();
                if (dataDevice != null)
                {
                    if (DataFacade.Proxies.Contains(dataDevice))
                    {
                        if (((IDeviceProxy)(DataFacade.Proxies[dataDevice])).IsBridgeInitialized)
                        {
                            return true;                           
                        }
                    }
                }
                }
            }
            return false;
        }
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // The access-level change items are forced visible for every selection before the base
            // class runs.
            mACChangeLevelTSB.Available = true;
            mACChangeLevelTSMI.Available = true;

            //Allocated to proxy
            mDialTSMI.Available = false;
            mHangUpTSMI.Available = false;
            mConnectTSMI.Available = false;
            mDisconnectTSMI.Available = false;

            //Allocated to proxy
            mSecondSeparatorTSMI.Available = false;

            // After this call, dial, hang-up, connect, disconnect and the second separator are
            // hidden, so a previous selection's visible items never carry over to a node type that
            // does not reveal them.
            base.OnSelectionChanged(proxy);

            if (proxy != null)
            {
                //Connections
                if (proxy.Data is DataConnection)
                {
                    DataConnection dataConnection = (DataConnection)proxy.Data;
                    // Test is offered only when Tools.IsElementAccessible passes and the device
                    // bridge is initialized. Set-default is offered for any accessible connection
                    // that is not already the default.
                    bool flagState = IsBridgeInitialized(proxy);
                    bool flagSecurity = Tools.IsElementAccessible(proxy.Data);
                    bool setDefaultOption = !dataConnection.IsDefault && flagSecurity;
                    mTestTSB.Available = flagSecurity && flagState;
                    mTestTSMI.Available = flagSecurity && flagState;
                    // The separators mirror test availability; for example, an inaccessible
                    // connection hides both the test items and their separators.
                    mSeparatorTSB.Available = this.mTestTSB.Available;
                    mSeparatorTSMI.Available = this.mTestTSMI.Available;
                    mSetDefaultTSB.Available = setDefaultOption;
                    mSetDefaultTSMI.Available = setDefaultOption;

                    #region Test FileTransfer Privileges                        
                    // The owning DataDevice is expected exactly three parents above the
                    // connection. If any level is missing, or the third is not a DataDevice, the
                    // method returns here and the edit items below are left untouched.
                    if (proxy.Data.Parent == null) { return; }
                    if (proxy.Data.Parent.Parent == null) { return; }
                    if (proxy.Data.Parent.Parent.Parent == null) { return; }

                    DataDevice dataDevice = proxy.Data.Parent.Parent.Parent as DataDevice;
                    if (dataDevice == null) { return; }
                    // Test stays visible but is disabled while the device allows file-transfer
                    // mode operations; the SFTP and serial ext-platform helpers invert this after
                    // calling the base.
                    mTestTSB.Enabled = !dataDevice.AllowFileTransferModeOperations;
                    mTestTSMI.Enabled = !dataDevice.AllowFileTransferModeOperations;
                    #endregion

                    IConnectionProxy connection = proxy as IConnectionProxy;
                    if (connection == null) { return; }

                    // While the connection is open, editing is blocked and a localized tooltip is
                    // shown; a closed connection re-enables edit and clears the tooltip with null.
                    if (connection.IsConnectionOpened)
                    {
                        mEditTSMI.Enabled = false;
                        mEditTSB.Enabled = false;
                        mEditTSMI.ToolTipText = LanguageResources.GetString("DisconnectToEdit");
                        mEditTSB.ToolTipText = LanguageResources.GetString("DisconnectToEdit");
                    }
                    else
                    {
                        mEditTSMI.Enabled = true;
                        mEditTSB.Enabled = true;
                        mEditTSMI.ToolTipText = null;
                        mEditTSB.ToolTipText = null;
                    }
                }
            }
        }
        /// <summary>
        /// An element matches when its TypeId contains this helper's CompatibleType, the type name
        /// each subclass returns; a null element never matches.
        /// </summary>
        public override bool IsCompatible(IElement element)
        {
            return element != null && element.TypeId.Contains(this.CompatibleType);
        }
        #endregion

        #region Virtual Methods
        /// <summary>
        /// Commands are unbound only on a managed dispose (disposing true); the finally block runs
        /// base.Dispose in every case, even if an unbind throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing == false)
                    return; // Nothing to do

                CommandManager.GetCommand("ConnectionTest").InvokerRemove(mTestTSB);
                CommandManager.GetCommand("NodeSetDefaultConnection").InvokerRemove(mSetDefaultTSB);

                CommandManager.GetCommand("ConnectionTest").InvokerRemove(mTestTSMI);
                CommandManager.GetCommand("NodeSetDefaultConnection").InvokerRemove(mSetDefaultTSMI);
                CommandManager.GetCommand("Dial").InvokerRemove(mDialTSMI);
                CommandManager.GetCommand("HangUp").InvokerRemove(mHangUpTSMI);

                CommandManager.GetCommand("ConnectionNodeDelete").InvokerRemove(mDeleteTSMI);
                CommandManager.GetCommand("ConnectionNodeDelete").InvokerRemove(mDeleteTSB);
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion
    }
}
