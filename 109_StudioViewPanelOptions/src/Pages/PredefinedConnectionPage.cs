/*
 * Shows the predefined connection parameter sets held by the presenter's connections manager, one
 * list row per set, and lets the user add, edit, delete and restore them. The constructor builds
 * and localizes the controls, then subscribes to the Initialized events of the data facade and the
 * connections manager so the list is rebuilt when either raises them. UpdatePage moves itself onto
 * the UI thread, then rebuilds the rows and button states under a lock. Each row's Tag holds the
 * manager's own ConnectionParameters object, so edits and deletions act on that object before the
 * manager saves the list.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Infrastructure;
using Studio.View.Module.Connection;
using Studio.View.Library;
using Studio.View.Panel.Options.Dialogs;
using Studio.MsgBox;
using Studio.Data.Model;
using ConnectionParameters = Studio.Data.Facade.Connection.ConnectionParameters;

namespace Studio.View.Panel.Options.Pages
{
	/// <summary>
	/// Page for Predefined connection parameters
	/// </summary>
	public partial class PredefinedConnectionPage : AbstractOptionsPage, IView
	{
		/// <summary>
		/// Category path returned by GetOptionsCategory. Being static, this one array is also the
		/// lock object UpdatePage uses, shared by every instance of the page.
		/// </summary>
		private static readonly string[] OPTIONS_CATEGOTY = new string[] { "Protocols", "PredefinedConnectionParameters" };
    private ProtocolPagePresenter mPresenter;

    #region Constructors

    public PredefinedConnectionPage(IOptionsPagesManager manager) : base(manager)
    {
      InitializeComponent();
      UpdateStrings();
      // Image index 0, which every row created in PopulateList uses.
      mImageList.Images.Add(Properties.Resources.networkConnections);
      mPresenter = new ProtocolPagePresenter(this);
      // OnDataChange checks InvokeRequired, so these events may be raised from any thread.
      mPresenter.DataFacade.Initialized += OnDataChange;
      mPresenter.ConnectionsManager.Initialized += OnDataChange;
    }

    /// <summary>
    /// Gets currently selected option category/section path
    /// </summary>
    public override string[] GetOptionsCategory()
    {
      return OPTIONS_CATEGOTY;
    }

    /// <summary>
    /// Refreshes the list of connections and the button states.
    /// </summary>
    public override void UpdatePage()
    {
      // Off the UI thread, Invoke runs UpdatePage there and blocks until it finishes; the return
      // keeps the rebuild from running a second time on the calling thread.
      if (mConnectionsListView.InvokeRequired)
      {
        mConnectionsListView.Invoke(new MethodInvoker(UpdatePage), null);
        return;
      }

      // Keeps two rebuilds from interleaving their Clear and Add calls on the list.
      lock (OPTIONS_CATEGOTY)
      {
        PopulateList();

        UpdateButtons();
      }
    }
    #endregion Constructors

    #region Implementation

    private void PopulateList()
    {
      mConnectionsListView.BeginUpdate();
      mConnectionsListView.Items.Clear();
      if (mPresenter.ConnectionsManager.PredefinedConnections.Count > 0)
      {
        foreach (ConnectionParameters par in mPresenter.ConnectionsManager.PredefinedConnections)
        {
			string name = par.Name;
          int type = par.ProtocolType;
					// Protocol column text: -1 gives "Any"; a type the facade supports gives its
					// driver manager's protocol name; a defined enum value gives its member name;
					// anything else stays "unknown".
					string driverName = "unknown";
		  if (type == -1) {
						driverName = "Any";
		  }
          else if ( mPresenter.DataFacade.IsDriverSupported((ProtocolTypeEnum) type)) {
              driverName = mPresenter.DataFacade.Drivers.GetManager(type).GetProtocolName();
            }
            else if (Enum.IsDefined(typeof (ProtocolTypeEnum), type)) {
              driverName = Enum.GetName(typeof(ProtocolTypeEnum), type);
            }
          ListViewItem item = new ListViewItem(driverName, 0);
          item.SubItems.Add(name);
          // The row carries the live object, not a copy, so edit and delete reach the manager's
          // list through it.
          item.Tag = par;
          mConnectionsListView.Items.Add(item);
        }
      }

      mConnectionsListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
      mConnectionsListView.EndUpdate();
    }

    private void OnEditClick(object sender, EventArgs e)
    {
      // MultiSelect is off, so index 0 is the only selected row.
      if (mConnectionsListView.SelectedItems.Count > 0)
      {
      	ConnectionParameters conn = mConnectionsListView.SelectedItems[0].Tag as ConnectionParameters;
        if (conn != null)
        {
          EditConnection(conn, false);
        }
      }
    }

    private void EditConnection(ConnectionParameters conn, bool showAll)
    {
      if (null == conn) return;

      DialogConnections dlg = new DialogConnections(conn, conn.DeviceType, conn.ProtocolType, showAll);
      dlg.SetConnection(conn);

      // The dialog is owned by the application's active form.
      DialogResult result = dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());

      if (DialogResult.OK == result)
      {
        // Values are written back into the same object that sits in PredefinedConnections, and
        // then the whole list is saved.
        dlg.GetConnection(conn);

        mPresenter.ConnectionsManager.SavePredefinedConnections();
      }
      // Runs on OK and on cancel alike, so the rows always reflect the current list.
      UpdatePage();
    }

    private void OnDataChange( object sender, EventArgs e )
    {
      if (mConnectionsListView.InvokeRequired)
      {
        mConnectionsListView.Invoke(new MethodInvoker(UpdatePage), null);
        return;
      }

      UpdatePage();
    }

    private void OnMouseDoubleClick(object sender, MouseEventArgs e)
    {
        OnEditClick( sender, e );
    }

    #endregion Implementation

    #region ILocalizedOption Members

    public void ChangeLanguage(IResourceManager rm)
    {
      UpdateStrings();
    }

    /// <summary>
    /// Updates language-dependent strings shown on controls
    /// </summary>
    private void UpdateStrings()
    {
      mInfoLabel.Text = LanguageResources.GetString("HereYouCanMaintainPredefinedParametersOfConnections");
      mEditBtn.Text = string.Format("{0}...", LanguageResources.GetString("Edit"));

      mProtocolCH.Text = LanguageResources.GetString("Protocol");
      mNameCH.Text = LanguageResources.GetString("Name");
    	mBtnAdd.Text = LanguageResources.GetString("Add");
    	mBtnRemove.Text = LanguageResources.GetString("Delete");
      mRestoreDefaults.Text = string.Format("{0}...", LanguageResources.GetString("RestoreDefaults"));
    }

  	#endregion String localization

    /// <summary>
    /// Null or empty names count as not unique. Names are compared with exact, case-sensitive
    /// equality, so "Line A" and "line a" can both exist.
    /// </summary>
    private bool IsUniqueConnName(string name)
    {
      if (String.IsNullOrEmpty(name))
        return false;
      foreach (ConnectionParameters parms in mPresenter.ConnectionsManager.PredefinedConnections)
      {
         if (parms.Name == name)
            return false;
      }

      return true;
    }

    private void mBtnAdd_Click(object sender, EventArgs e)
    {
      string name = string.Empty;
      var dlgNewPredConn = new DialogNewPredefinedConnection(mPresenter.DataFacade, null, null, name);
      // The same dialog is shown again after OK with an empty or duplicate name; Cancel leaves the
      // method with no change.
      while (dlgNewPredConn.ShowDialog() == DialogResult.OK)
        {
				name = dlgNewPredConn.ConnectionName;
				if (IsUniqueConnName(name))
				{
					ConnectionParameters conn = null;
          var protoType = new int[] {dlgNewPredConn.Protocol};
          var deviceType = new int[] {(int)DeviceTypeEnum.None};
          // The lookup uses the chosen protocol with DeviceTypeEnum.None; the first match is
          // cloned so the stored default is left untouched.
          var defaultConnectionsLst = mPresenter.ConnectionsManager.FindDefaultConnections(protoType, 0,  deviceType);
					if (defaultConnectionsLst.Count > 0)
						conn = (ConnectionParameters)defaultConnectionsLst[0].Clone();

					if (null == conn)
					{
						conn = new ConnectionParameters();
            conn.ProtocolType = dlgNewPredConn.Protocol;
					}

					conn.Name = name;
					// The new set joins the in-memory list before the editor opens; the list is
					// saved only if the editor returns OK.
					mPresenter.ConnectionsManager.PredefinedConnections.Add(conn);
					UpdatePage();
					EditConnection(conn, false);
					return;
        }
    }
    }

    private void UpdateButtons()
    {
        // Delete and Edit both need a selected row, so they are enabled together.
        if (mConnectionsListView.SelectedItems.Count > 0) {
          mBtnRemove.Enabled = true;
          mEditBtn.Enabled = true;
        }
      else
        {
          mBtnRemove.Enabled = false;
          mEditBtn.Enabled = false;
        }
    }

    private void mBtnRemove_Click(object sender, EventArgs e)
    {
      if (mConnectionsListView.SelectedItems.Count <= 0)
        return;

      // The row must carry a ConnectionParameters in its Tag, otherwise nothing is removed.
      var lvItem = mConnectionsListView.SelectedItems[0];
      var conn = lvItem.Tag as ConnectionParameters;

      if (null == conn)
        return;

      //ask for delete
      if (StudioMessageBox.Show($"{LanguageResources.GetString("AreYouSureYouWantToDelete")}",
          LanguageResources.GetString("DeleteConfirmation"), MessageBoxButtons.YesNo,
          MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.Yes)
        return;

			// Removal and save happen only after a Yes answer; No is the default button.
			mPresenter.ConnectionsManager.PredefinedConnections.Remove(conn);
			mPresenter.ConnectionsManager.SavePredefinedConnections();
			UpdatePage();
    }

    private void mConnectionsListView_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
    {
      UpdateButtons();
    }

    private void OnRestoreDefaults( object sender, EventArgs e )
    {
      if (DialogResult.Yes == StudioMessageBox.Show(LanguageResources.GetString("RestoreDefaultSettingsForThisPage"),
        LanguageResources.GetString("RestoreDefaults"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2))
      {
        // After repair, only PopulateList runs, so this path skips the lock and the UpdateButtons
        // call that UpdatePage adds.
        mPresenter.ConnectionsManager.RepairConnection(false);
        PopulateList();
      }
    }
  }
}
