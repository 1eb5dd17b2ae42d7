/*
 * Supplies the toolbar and context menu for connection-folder nodes: a plain new-connection entry
 * and a predefined-connection drop-down. The drop-down is filled from
 * ConnectionsManager.PredefinedConnections each time a folder is selected. Only connections whose
 * protocol type matches the selected folder are listed. The drop-down is shown only when the
 * predefined-connections setting is on, the folder is accessible, at least one entry matched, and
 * the folder has no S30 device as a parent. The drop-down entries are created and bound to a
 * shared command while the program runs, and are unbound again on rebuild and in Dispose.
 */
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Elements.ConnectionsFolder;
using Studio.View.Module.General.TLV.Elements.Device;
using Studio.View.Module.General.Properties;
using Melrovex.Globalization;
using System;
using Studio.Security;
using Studio.Data.Facade.Connection;
using System.Collections.Generic;
using System.Globalization;
using System.Drawing;
using Studio.Logger;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// ConnectionFolder Node Helper.
    /// </summary>
    public class ConnectionFolderNodeHelper : AbstractNodeHelper
    {
        public ConnectionFolderNodeHelper()
            : base()
        {
        }

        #region Private fields
        /// <summary>
        /// Holds one sub-entry per matching predefined connection; it is rebuilt on every
        /// selection.
        /// </summary>
        private ToolStripMenuItem mAddPredefinedConnectionTSMI;
        private ToolStripMenuItem mAddConnectionTSMI;
        private ToolStripButton mAddConnectionTSB;
        /// <summary>
        /// A drop-down button, so its sub-entries can mirror those of the menu item.
        /// </summary>
        private ToolStripDropDownButton mAddPredefinedConnectionTSB;
        #endregion Private fields

        #region Override

        #region Toolbar
        /// <summary>
        /// Builds the toolbar.
        /// </summary>
        protected override void BuildToolBar()
        {
            mAddConnectionTSB = new ToolStripButton();
            mAddPredefinedConnectionTSB = new ToolStripDropDownButton();

            // Build tool strip button
            NodeToolStrip.Items.AddRange(new ToolStripItem[] 
            { 
                mAddConnectionTSB,
                mAddPredefinedConnectionTSB,
                new ToolStripSeparator ()
            });

            // 
            // mAddConnectionTSB
            // 
            mAddConnectionTSB.Name = "mAddConnectionTSB";
            // The label is the localized text followed by "..."; OnChangeLanguage repeats this
            // format.
            mAddConnectionTSB.Text = string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("NewConnection"));
            mAddConnectionTSB.Image = Resources.NewDocumentHS;
            mAddConnectionTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // 
            // mAddPredefinedConnectionTSB
            // 
            mAddPredefinedConnectionTSB.Name = "mAddPredefinedConnectionTSB";
            mAddPredefinedConnectionTSB.Text = LanguageResources.GetString("PredefinedConnection");
            mAddPredefinedConnectionTSB.Image = Resources.MoveToFolderHS;
            mAddPredefinedConnectionTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;

            // Add commands
            CommandManager.GetCommand("NodeAddConnection").InvokerAdd(mAddConnectionTSB);

            // The base build runs first, and its explore button is then removed from the toolbar.
            base.BuildToolBar();

            // Remove explore command on tool strip
            NodeToolStrip.Items.Remove(mExploreTSB);
        }

        #endregion

        #region Context menu
        /// <summary>
        /// Builds the context menu.
        /// </summary>
        protected override void BulidContextMenu()
        {
            mAddConnectionTSMI = new ToolStripMenuItem();
            mAddPredefinedConnectionTSMI = new ToolStripMenuItem();

            NodeContextMenu.Items.AddRange(new ToolStripItem[] 
            { 
                mAddConnectionTSMI,
                mAddPredefinedConnectionTSMI,
                new ToolStripSeparator()
            });

            // 
            // mAddConnectionTSMI
            // 
            mAddConnectionTSMI.Name = "mAddConnectionTSMI";
            mAddConnectionTSMI.Text = string.Format(
                CultureInfo.InvariantCulture, 
                "{0}...", 
                LanguageResources.GetString("NewConnection"));
            mAddConnectionTSMI.Image = Resources.NewDocumentHS;

            // 
            // mAddPredefinedConnectionTSMI
            // 
            mAddPredefinedConnectionTSMI.Name = "mAddPredefinedConnectionTSMI";
            mAddPredefinedConnectionTSMI.Text = LanguageResources.GetString("PredefinedConnection");
            mAddPredefinedConnectionTSMI.Image = Resources.MoveToFolderHS;

            // Add commands
            CommandManager.GetCommand("NodeAddConnection").InvokerAdd(mAddConnectionTSMI);

            // The explore entry set up by the base build is removed only after that build has run.
            base.BulidContextMenu();

            NodeContextMenu.Items.Remove(mExploreTSMI);
        }

        #endregion

        /// <summary>
        /// Ons the change language.
        /// </summary>
        protected override void OnChangeLanguage()
        {
            // Set text with language name
            mAddConnectionTSB.Text = string.Format(
                CultureInfo.InvariantCulture, 
                "{0}...", 
                LanguageResources.GetString("NewConnection"));
            // The menu label is copied from the button just set, so both show the same text.
            mAddConnectionTSMI.Text = mAddConnectionTSB.Text;

            mAddPredefinedConnectionTSMI.Text = LanguageResources.GetString("PredefinedConnection");
            mAddPredefinedConnectionTSB.Text = mAddPredefinedConnectionTSMI.Text;

            // The base refresh runs after the folder-specific labels are set. The predefined
            // sub-entries keep their connection names and need no translation.
            base.OnChangeLanguage();
        }
        public override TLVElement CreateTLVElement(IElement element)
        {
            // Elements that are not connection folders give null.
            if (this.IsCompatible(element))
            {
                // The proxy is cast to ConnectionFolderProxy, which throws if DataFacade returns
                // another proxy type. The element shares this helper's menu and toolbar.
                ConnectionsFolderTLVElement tlvElement = new ConnectionsFolderTLVElement((ConnectionFolderProxy)DataFacade.CreateProxy(element))
                {
                    Menu = NodeContextMenu,
                    Toolbar = NodeToolStrip
                };
                tlvElement.Refresh();
                return tlvElement;
            }
            return null;
        }
		/// <summary>
		/// Gets the compatible type name.
		/// </summary>
		public override string CompatibleType
		{
			get
			{
				return typeof(DataConnectionFolder).ToString();
			}
        }

        /// <summary>
        /// Determines whether [is selection acceptable] [the specified proxy].
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        protected override void OnSelectionChanged(IElementProxy proxy)
        {
            // Unlike the other helpers, the base handler runs first here, so the availability set
            // below has the final say.
            base.OnSelectionChanged(proxy);
            // Check acceptability of nodes selected
            if (proxy != null && this.IsCompatible(proxy.Data))
            {
                // The drop-down is rebuilt before its count is read below, so the count reflects
                // this selection.
                BuidPredefinedConnectionMenu(proxy.Data as IProtocolType);

                bool accessible = Tools.IsElementAccessible(proxy.Data);
                // Check if option is checked in tools/option.
                bool hasPredefCon = Studio.Settings.Properties.Settings.Default.SupportPredefinedConn;
                // A folder under an S30 device never shows the predefined entries, whatever the
                // setting is.
                bool mHasSisProtPresent = GetNodesUtils().HasS30DeviceAsParent(proxy.Data);

                mAddConnectionTSB.Available = accessible;
                mAddConnectionTSMI.Available = accessible;

                // All four conditions must hold. For example, with the setting on and an
                // accessible folder, two matching connections but an S30 parent, the last term is
                // false and the drop-down is hidden.
                mAddPredefinedConnectionTSB.Available = hasPredefCon && accessible && mAddPredefinedConnectionTSB.DropDownItems.Count > 0 && false == mHasSisProtPresent;
                mAddPredefinedConnectionTSMI.Available = hasPredefCon && accessible && mAddPredefinedConnectionTSMI.DropDownItems.Count > 0 && false == mHasSisProtPresent;

            }
        }
        /// <summary>
        /// Rebuilds both drop-downs from the predefined connections that share the selection's
        /// protocol type, and hides both drop-downs when nothing matched or reading the list threw.
        /// </summary>
        private void BuidPredefinedConnectionMenu(IProtocolType selection)
        {
            //
            // Clear predefined menu's
            //
            foreach (ToolStripMenuItem tsmi in mAddPredefinedConnectionTSMI.DropDownItems)
            {
                // Old entries are unbound from the command before the collections are cleared, so
                // the command keeps no entries that are no longer shown.
                CommandManager.GetCommand("NodeAddConnectionPredef").InvokerRemove(tsmi);
            }
            foreach (ToolStripMenuItem tsmi in mAddPredefinedConnectionTSB.DropDownItems)
            {
                CommandManager.GetCommand("NodeAddConnectionPredef").InvokerRemove(tsmi);
            }
            mAddPredefinedConnectionTSMI.DropDownItems.Clear();
            mAddPredefinedConnectionTSB.DropDownItems.Clear();
            // Build predefined connections list
            bool exception = false;
            try
            {
                // An empty list adds nothing, and the count check below then hides both
                // drop-downs.
                if (ConnectionsManager.PredefinedConnections.Count > 0)
                {
                    foreach (ConnectionParameters conPara in ConnectionsManager.PredefinedConnections)
                    {
                        // The selection comes from an "as" cast. If the folder data is not an
                        // IProtocolType, reading ProtocolType throws, and the catch below hides
                        // the drop-downs.
                        if (conPara.ProtocolType == selection.ProtocolType)
                        {
                            // Tag carries the ConnectionParameters, so the invoked entry
                            // identifies its connection.
                            ToolStripMenuItem item = new ToolStripMenuItem(conPara.Name);
                            item.Image = Resources.NewDocumentHS;
                            item.Tag = conPara;

                            // Add to menu strip
                            mAddPredefinedConnectionTSMI.DropDownItems.Add(item);
                            // Add command
                            CommandManager.GetCommand("NodeAddConnectionPredef").InvokerAdd(item);
                            // Clone all and link for tool strip menu item
                            item = new ToolStripMenuItem(conPara.Name);
                            // A second item is built because a WinForms ToolStripItem can have
                            // only one owner: adding the first item to the toolbar drop-down would
                            // remove it from the menu. Both copies share the same
                            // ConnectionParameters.
                            item.Image = Resources.NewDocumentHS;
                            item.Tag = conPara;
                            // Add to tool strip
                            mAddPredefinedConnectionTSB.DropDownItems.Add(item);
                            // Add command
                            CommandManager.GetCommand("NodeAddConnectionPredef").InvokerAdd(item);
                        }
                    }
                }
            }
            catch (Exception)
            {
                // Any failure while the list is read or built is swallowed; the drop-downs are
                // hidden and no error reaches the caller.
                exception = true;
            }

            // An empty result hides both drop-downs here, which matches the count test in
            // OnSelectionChanged.
            if (exception || mAddPredefinedConnectionTSMI.DropDownItems.Count == 0)
            {
                mAddPredefinedConnectionTSMI.Available = false;
                mAddPredefinedConnectionTSB.Available = false;
            }
        }
        #endregion

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
        protected override void Dispose(bool disposing)
        {
            // Base disposal runs in finally, even if unbinding fails.
            try
            {
                if (disposing)
                {
                    // Remove command
                    CommandManager.GetCommand("NodeAddConnection").InvokerRemove(mAddConnectionTSB);
                    CommandManager.GetCommand("NodeAddConnection").InvokerRemove(mAddConnectionTSMI);

                    // The predefined entries bound at the last selection are unbound too, since a
                    // rebuild unbinds them only when the next selection arrives.
                    foreach (ToolStripMenuItem tsmi in mAddPredefinedConnectionTSMI.DropDownItems)
                    {
                        CommandManager.GetCommand("NodeAddConnectionPredef").InvokerRemove(tsmi);
                    }

                    foreach (ToolStripMenuItem tsmi in mAddPredefinedConnectionTSB.DropDownItems)
                    {
                        CommandManager.GetCommand("NodeAddConnectionPredef").InvokerRemove(tsmi);
                    }
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
    }
}
