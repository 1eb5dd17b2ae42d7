using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade.Connection;
using Studio.Data.Model;
using Studio.Infrastructure;
using Studio.View.Controls;
using Studio.View.Library;
using Studio.View.Module.Connection;
using Studio.View.Panel.Options.Dialogs;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// The options page for managing of default parameters of connections.
    /// </summary>
    public partial class DefaultConnectionOptionsPage : AbstractOptionsPage, IView
    {
        private static readonly string[] OPTIONS_CATEGOTY = { "Protocols", "DefaultConnectionParameters" };
		private ProtocolPagePresenter mPresenter = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="DefaultConnectionOptionsPage"/> class.
        /// </summary>
        public DefaultConnectionOptionsPage(IOptionsPagesManager manager)
            :base(manager)
        {
            InitializeComponent();
            // Only the text is set here. The list fills later through UpdatePage or the data
            // events.
            UpdateStrings();

            // These buttons are hidden, but their Click handlers stay wired.
            this.mSetupBtn.Visible = false;
            this.mEditInitialBtn.Visible = false;
            // This is image index 0, which every list item uses.
            this.mImageList.Images.Add(global::Studio.View.Panel.Options.Properties.Resources.networkConnections);

            mPresenter = new ProtocolPagePresenter(this);
            // The list is rebuilt whenever either the data facade or the connections manager
            // finishes initializing. Nothing here unsubscribes.
            mPresenter.DataFacade.Initialized += new EventHandler(this.OnDataChange);
            mPresenter.ConnectionsManager.Initialized += new EventHandler(this.OnDataChange);
        }

        /// <summary>
        /// Gets the options category.
        /// </summary>
        /// <returns>The options category.</returns>
        public override string[] GetOptionsCategory()
        {
            return OPTIONS_CATEGOTY;
        }

        /// <summary>
        /// Updates the page.
        /// </summary>
        public override void UpdatePage()
        {
            // Data reload events may arrive on a worker thread; Invoke runs this method again on
            // the UI thread and blocks until it finishes, so the caller returns only after the
            // list is rebuilt.
            if (this.mConnectionsListView.InvokeRequired)
            {
                this.mConnectionsListView.Invoke(new MethodInvoker(UpdatePage));
                return;
            }
            
			// The lock object is a static array, so every instance of this page shares one lock
			// and their list rebuilds run one at a time.
			lock (OPTIONS_CATEGOTY)
			{
				this.PopulateList();
				this.UpdateButtons();
			}
        }

        /// <summary>
        /// Populates the list with information.
        /// </summary>
        private void PopulateList()
        {
            mConnectionsListView.BeginUpdate();
            mConnectionsListView.Items.Clear();
			// When there are no defaults, the list is only cleared and its columns resized.
			if (mPresenter.ConnectionsManager.DefaultConnections.Count > 0)
			{
                int protocolType;
                int deviceType;
                int portType;
                string deviceString;
                string portString;
                string protocolString;
                foreach (ConnectionParameters conn in mPresenter.ConnectionsManager.DefaultConnections)
                {
                    protocolType = conn.ProtocolType;
                    deviceType = conn.DeviceType;
                    portType = conn.PortType;
                    protocolString = "unknown"; // not translated
                    deviceString = DataFileUtilities.GetDeviceTypeDescription (deviceType);
                    portString = "unknown"; // not translated 
                    switch (portType)
                    {
                        case 1:
                        case 2:
                        case 3:
                        case 4:
                        case 5:
                        case 8:
                        case 9:
                            portString = mPresenter.ConnectionsManager.GetPortTitle(portType);
                            break;
                        default:
                            // This continue applies to the foreach, not the switch, so a
                            // connection whose port type is not one of 1–5, 8 or 9 is left out of
                            // the list entirely and the "unknown" port text is never shown.
                            continue;
                    }

                    // A protocol type of -1 is shown as the translated "Any". The driver's own
                    // name is preferred over the enum name, and "unknown" remains when neither
                    // applies.
                    if (protocolType == -1)
                    {
                        protocolString = Melrovex.Globalization.LanguageResources.GetString("Any");
                    }
                    else if (mPresenter.DataFacade.IsDriverSupported((ProtocolTypeEnum)protocolType))
                    {
                        protocolString = mPresenter.DataFacade.Drivers.GetManager(protocolType).GetProtocolName();
                    }
                    else if (Enum.IsDefined(typeof(ProtocolTypeEnum), protocolType))
                    {
                        protocolString = Enum.GetName(typeof(ProtocolTypeEnum), protocolType);
                    }

                    ListViewItem lvi = new ListViewItem(protocolString, 0);
                    lvi.SubItems.Add(deviceString);
                    lvi.SubItems.Add(portString);
                    // The edit handlers read the ConnectionParameters back from Tag, and the
                    // dialogs change that same object before it is saved.
                    lvi.Tag = conn;
                    mConnectionsListView.Items.Add(lvi);
				}
			}
            // Column widths follow the header text, which UpdateStrings may have changed.
            mConnectionsListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
            mConnectionsListView.EndUpdate();
        }

        /// <summary>
        /// Handles the Click event of the mSetupBtn. Setups connection options.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data.</param>
        private void OnSetupClick(object sender, EventArgs e)
        {
            if (this.mConnectionsListView.SelectedItems.Count > 0)
            {
                // With any other Tag type, as yields null, and SetupConnection returns without
                // doing anything.
                ConnectionParameters conn = this.mConnectionsListView.SelectedItems[0].Tag as ConnectionParameters;
                SetupConnection(conn);
            }
        }

        /// <summary>
        /// Handles the Click event of the mEditBtn. Edits connections info. 
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data.</param>
        private void OnEditClick(object sender, EventArgs e)
        {
            if (this.mConnectionsListView.SelectedItems.Count > 0)
            {
                ConnectionParameters conn = this.mConnectionsListView.SelectedItems[0].Tag as ConnectionParameters;
                this.EditConnection(conn, false);
            }
        }

        /// <summary>
        /// Handles the Click event of the mEditInitialBtn. Edits connections info on the advanced tab.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="T:System.EventArgs"/> that contains the event data.</param>
        private void OnEditInitialClick(object sender, EventArgs e)
        {
            if (this.mConnectionsListView.SelectedItems.Count > 0)
            {
                ConnectionParameters conn = this.mConnectionsListView.SelectedItems[0].Tag as ConnectionParameters;
                this.EditConnection(conn, true);
            }
        }

        /// <summary>
        /// Setups the connection.
        /// </summary>
        /// <param name="conn">The connection.</param>
        private void SetupConnection(ConnectionParameters conn)
        {
            if (conn == null)
            {
                return;
            }

            using (DialogConnectionMaintain dialog = new DialogConnectionMaintain(conn))
            {
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    mPresenter.ConnectionsManager.SaveDefaultConnections();
                }
            }
            
        }

        /// <summary>
        /// Edits the connection.
        /// </summary>
        /// <param name="conn">The connection.</param>
        /// <param name="showAll">if set to <c>true</c> show all initial parameters .</param>
        private void EditConnection(ConnectionParameters conn, bool showAll)
        {
            if (conn == null)
            {
                return;
            }

            using (DialogConnections dialog = new DialogConnections(conn, conn.DeviceType, conn.ProtocolType, showAll))
            {
                dialog.SetConnection(conn);
                // The active form of the application is the owner, so the dialog stays modal over
                // it.
                DialogResult answer = dialog.ShowDialog(Studio.Infrastructure.ServicesManager.Get<IApplicationController>().GetActiveForm());
                if (DialogResult.OK == answer)
                {
                    // The dialog writes into conn in place only on OK, so Cancel leaves the stored
                    // default unchanged. All defaults are then saved together.
                    dialog.GetConnection(conn);
                    mPresenter.ConnectionsManager.SaveDefaultConnections();
                }
            }
        }

        /// <summary>
        /// Called when [data change].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnDataChange(object sender, EventArgs e)
        {
            // Invoke on the control GUI thread.
            if (this.mConnectionsListView.InvokeRequired)
            {
                this.mConnectionsListView.Invoke(new MethodInvoker(this.UpdatePage));
            }
            else
            {
                this.UpdatePage();
            }
        }

        /// <summary>
        /// Handles the MouseDoubleClick event of the mConnectionsListView control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.MouseEventArgs"/> instance containing the event data.</param>
        private void OnMouseDoubleClick(object sender, MouseEventArgs e)
        {
            // A double-click acts like Edit even when the Edit button is disabled. With no
            // selection it does nothing.
            this.OnEditClick(sender, e); 
        }

        #region IView Members

        /// <summary>
        /// Change language.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            UpdateStrings();
            // This rebuilds the list directly, without the UI-thread check, the lock or the button
            // refresh that UpdatePage applies. It re-reads the "Any" text and the device
            // descriptions in the new language.
            PopulateList();
        }

        #endregion

        /// <summary>
        /// Updates strings.
        /// </summary>
		private void UpdateStrings()
		{
            mInfoLabel.Text = Melrovex.Globalization.LanguageResources.GetString("HereYouCanMaintainDefaultParametersOfConnections");

            this.mEditBtn.Text = String.Format("{0}...", LanguageResources.GetString("Edit"));
            this.mSetupBtn.Text = String.Format("{0}...", LanguageResources.GetString("Setup"));
            this.mEditInitialBtn.Text = "Edit Initial..."; //not localized
            this.mProtocolCH.Text = Melrovex.Globalization.LanguageResources.GetString("Protocol");
            this.mDeviceCH.Text = Melrovex.Globalization.LanguageResources.GetString("DeviceType");
            this.mPortCH.Text = Melrovex.Globalization.LanguageResources.GetString("PortType");

            this.mRestoreDefaults.Text = String.Format("{0}...", LanguageResources.GetString("RestoreDefaults"));
        }

        /// <summary>
        /// Handles the ItemSelectionChanged event of the mConnectionsListView control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.ListViewItemSelectionChangedEventArgs"/> instance containing the event data.</param>
        private void mConnectionsListView_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            UpdateButtons();
        }

        /// <summary>
        /// Updates buttons.
        /// </summary>
        private void UpdateButtons()
        {
            // MultiSelect is off, so at most one item is selected, and Edit acts on it.
            if (this.mConnectionsListView.SelectedItems.Count > 0)
            {
                this.mEditBtn.Enabled = true;
            }
            else
            {
                this.mEditBtn.Enabled = false;
            }
        }

        /// <summary>
        /// Handles the Click event of the mRestoreDefaults control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void OnRestoreDefaults(object sender, EventArgs e)
        {
            // Button2 ("No") is the default, so pressing Enter does not reset anything.
            DialogResult result = StudioMessageBox.Show(Melrovex.Globalization.LanguageResources.GetString("RestoreDefaultSettingsForThisPage"),
                                                          Melrovex.Globalization.LanguageResources.GetString("RestoreDefaults"),
                                                          MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

            if (result == DialogResult.Yes)
            {
                // The list is rebuilt here because this call does not raise the events handled by
                // OnDataChange.
                mPresenter.ConnectionsManager.RepairConnection(true);
                this.PopulateList();
            }
        }
    }
}
