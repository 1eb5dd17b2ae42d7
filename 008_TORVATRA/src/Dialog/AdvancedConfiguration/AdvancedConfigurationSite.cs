/*
 * Presents a dialog where the user orders, adds, edits, removes and activates server entries, then
 * saves them when OK is pressed. Each entry is held twice: as a DMsServer in mSourceList and as a
 * row in mServersListView. The edit handlers change both at the same index, so a row position
 * names the matching server. Validate and Check index each start an operation on the shared
 * service proxy, keep its id in operationId and hand it to a MonitorWorker whose completion
 * handler reports the result and re-enables the controls. While either operation runs, a flag
 * locks the controls, turns the pressed button into an abort button and makes FormClosing refuse
 * to close.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using TORVATRA.Configuration;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Drivers;
using TORVATRA.Workers;

namespace TORVATRA.Dialog.AdvancedConfiguration
{
    /// <summary>
    /// Summary description for AdvancedConfigurationSite.
    /// </summary>
    [DebuggerDisplay("Source Path = {mSourcePath}")]
    internal class AdvancedConfigurationSite : Form
    {
        /// <summary>
        /// The file indexer used for checking if file belong to the index
        /// </summary>
        private FileIndexer fileIndexer = new FileIndexer();

        /// <summary>
        /// The reference to the data service proxy
        /// </summary>
        private TORVATRAServiceProxy proxy;

        /// <summary>
        /// The reference to the worker
        /// </summary>
        private MonitorWorker worker;

        /// <summary>
        /// The identifier of the asynchronous operation
        /// </summary>
        private string operationId;

        /// <summary>
        /// List of errors returned by operation
        /// </summary>
        private List<ServiceMessage> errors;

        /// <summary>
        /// List of sources,by reading xml file
        /// </summary>
        private List<DMsServer> mSourceList;

        /// <summary>
        /// Occurred with LV calling - must be private (debug)
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool mListEvent;

        /// <summary>
        /// Url address that is used for validating or check index
        /// </summary>
        private string urlAddress;

        /// <summary>
        /// same as in menus
        /// </summary>
        private int selectedNum;

        /// <summary>
        /// Gets the flag indicating whether index is being checked
        /// </summary>
        private bool mIsCheckingIndex;

        /// <summary>
        /// Gets the flag indicating whether server configuration is being validated
        /// </summary>
        private bool mIsValidating;

        /// <summary>
        /// Designer component container, released in Dispose.
        /// </summary>
        private IContainer components;
        private ColumnHeader mSiteColumnHeader;
        private ColumnHeader mProtocolColumnHeader;
        private ColumnHeader mActiveColumnHeader;
        private ColumnHeader mNameColumnHeader;
        private ColumnHeader mNumberColumnHeader;
        /// <summary>
        /// Rows here and entries in mSourceList are kept at matching indices; column 1 holds the
        /// order number and columns 2, 3 and 4 hold path, description and protocol.
        /// </summary>
        private ListView mServersListView;
        private TableLayoutPanel mTableLayoutPanel1;
        private TableLayoutPanel mTableLayoutPanel2;
        private Label mLabel;
        private PictureBox mPictureBox;
        private Button mUpButton;
        private Button mDownButton;
        private Button mOkButton;
        private Button mButtonCancel;
        private Button mRemoveButton;
        private Button mAddButton;
        private Button mValidateButton;
        private Button mEditButton;
        /// <summary>
        /// Shown only when the program was started with one of the admin switches the constructor
        /// looks for.
        /// </summary>
        private Button mCheckIndex;

        /// <summary>
        /// Initializes a new instance of the <see cref="AdvancedConfigurationSite"/> class.
        /// </summary>
        public AdvancedConfigurationSite()
        {
            // The proxy is a shared instance; operations started from this form run on it and are
            // later queried and cancelled by the id it returns.
            proxy = TORVATRAServiceProxy.Instance;

            // Starts empty so the rest of the form has a list to work on when the configuration
            // file is missing.
            mSourceList = new List<DMsServer>();
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Must run after InitializeComponent, because it sets text on controls that method
            // creates.
            SetControlsTextInCurentLanguage();

            //read xml data
            try
            {
                // A missing file is not an error; the list simply stays empty.
                if (File.Exists(DMsServersFile.Path))
                {
                    ReadConfiguration();

                }
            }
            catch
            {
                // Any failure while reading leaves an empty list and an emptied view, so a broken
                // file opens as a blank configuration instead of aborting the dialog.
                this.mSourceList = new List<DMsServer>();
                AddToListView(this.mSourceList);
            }

            // Selecting the first row raises SelectedIndexChanged, which recomputes the buttons
            // for that selection.
            if (mServersListView.Items.Count > 0)
            {
                mServersListView.Items[0].Selected = true; ;
            }

            // Check index starts hidden and is shown only when a matching switch is found; the
            // comparison ignores case, so /ADMIN also counts.
            mCheckIndex.Visible = false;

            // Read command line args and determine if Administrative mode
            // is requested via /admin, -admin, /a, or -a switch
            string[] args = System.Environment.GetCommandLineArgs();
            // The first element is the program path itself; the loop stops at the first matching
            // switch.
            foreach (string arg in args)
            {
                if (arg.Equals("/admin", StringComparison.OrdinalIgnoreCase)
                    || arg.Equals("-admin", StringComparison.OrdinalIgnoreCase)
                    || arg.Equals("/a", StringComparison.OrdinalIgnoreCase)
                    || arg.Equals("-a", StringComparison.OrdinalIgnoreCase))
                {
                    mCheckIndex.Visible = true;
                    break;
                }
            }

            UpdateButtons();
        }

        /// <summary>
        /// Setups the authorization credentials
        /// </summary>
        /// <param name="selectedIndex">Selected item index</param>
        private void SetupCredentials(int selectedIndex)
        {
            // Does nothing when the index is past the end of mSourceList, leaving TORVATRAAuth
            // unchanged from the last call.
            if (mSourceList.Count > selectedIndex)
            {
                // The proxy calls read TORVATRAAuth.AuthObject and TORVATRAAuth.AskForAuth, so this must run
                // before StartValidateServer or StartCheckIndex.
                TORVATRAAuth.AskForAuth = true;
                // Builds the auth object from the stored one of the server at the same position as
                // the selected row, so this depends on the list view and mSourceList being in the
                // same order.
                TORVATRAAuth.AuthObject = Configuration.DMsServerAuth.AuthObjectsFactory.Create(mSourceList[selectedIndex].AuthObject);
            }
        }

        /// <summary>
        /// Sets Dialog strings in current language.
        /// </summary>
        private void SetControlsTextInCurentLanguage()
        {
            // Text set here replaces the designer defaults assigned in InitializeComponent.
            this.Text = LanguageResources.GetString("AdvancedConfigurationSite");
            this.mValidateButton.Text = LanguageResources.GetString("&Validate");
            this.mAddButton.Text = LanguageResources.GetString("&Add");
            this.mRemoveButton.Text = LanguageResources.GetString("&Delete");
            this.mButtonCancel.Text = LanguageResources.GetString("Cancel");
            this.mLabel.Text = LanguageResources.GetString("PleaseChooseSite");
            this.mOkButton.Text = LanguageResources.GetString("OK");
            this.mDownButton.Text = LanguageResources.GetString("Move&Down");
            this.mUpButton.Text = LanguageResources.GetString("Move&Up");
            this.mProtocolColumnHeader.Text = LanguageResources.GetString("ColumnHeaderProtocol");
            this.mNameColumnHeader.Text = LanguageResources.GetString("ColumnHeaderName");
            this.mSiteColumnHeader.Text = LanguageResources.GetString("ColumnHeaderSite");
            this.mNumberColumnHeader.Text = LanguageResources.GetString("ColumnHeaderOrder");
            this.mActiveColumnHeader.Text = LanguageResources.GetString("ColumnHeaderActive");

            this.mEditButton.Text = LanguageResources.GetString("&Edit");
            // This resource key carries no ampersand, so one is prepended to give the button an
            // access key from the first letter of the translated text; OnServerIndexChecked
            // restores the caption in the same way.
            this.mCheckIndex.Text = "&" + LanguageResources.GetString("CheckIndex");
        }

        /// <summary>
        /// Add sources to the Source ListView that is specified in AdvancedConfigurationSite dialog.
        /// </summary>
        /// <param name="sourcesList">List of sources</param>
        private void AddToListView(List<DMsServer> sourcesList)
        {
            //adding number of items in LV. For removing and adding after
            int ind = 1;
            // One array is reused for every row; each new ListViewItem builds its own sub-items
            // from it, so later overwrites do not change rows already added.
            string[] lvItem = new string[5];

            // Clearing first makes the view mirror sourcesList exactly, including when the list is
            // empty.
            mServersListView.Items.Clear();

            foreach (DMsServer source in sourcesList)
            {
                // Column 0 is the checkbox column and carries no text; column 1 gets the 1-based
                // order number that GetIndex reads back, so the third server shows "3".
                lvItem[0] = String.Empty;
                lvItem[1] = ind.ToString();
                lvItem[2] = source.Path.Trim();
                lvItem[3] = source.Description.Trim();
                // The protocol is trimmed and lower-cased, so " FTP " is shown as "ftp".
                lvItem[4] = source.Protocol.Trim().ToLower();

                mServersListView.Items.Add(new ListViewItem(lvItem, 0));
                // The checked state is applied after the item is added; any ItemCheck raised by
                // this is ignored by OnServersListViewItemCheck until mListEvent has been set.
                mServersListView.Items[mServersListView.Items.Count - 1].Checked = source.Check;

                ind++;
            }
        }

        /// <summary>
        /// Reads the editable sources from the configuration file and shows them in the list view.
        /// </summary>
        private void ReadConfiguration()
        {
            // Replaces mSourceList entirely and rebuilds the view from it, so both start aligned
            // by index.
            this.mSourceList = DMsServersFile.GetEditableSources();
            AddToListView(this.mSourceList);
        }

        /// <summary>
        /// Gives the index of the named item
        /// </summary>
        /// <param name="item">Named item</param>
        /// <returns>Index of the item</returns>
        private int GetIndex(ListViewItem item)
        {
            int num;
            // Reads column 1, the order number; every row built by AddToListView or
            // mButtonAdd_Click has five sub-items, so index 1 exists.
            ListViewItem.ListViewSubItem subItem = (ListViewItem.ListViewSubItem)item.SubItems[1];
            try
            {
                // Non-numeric or empty text makes Convert throw, and the caught failure yields -1;
                // "4" gives 4, "" gives -1.
                num = Convert.ToInt32(subItem.Text);
            }
            catch
            {
                num = -1;
            }

            return num;
        }

        /// <summary>
        /// Raises Up Click Event.
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnUpButtonClick(object sender, EventArgs e)
        {
            // Requires a selection and at least two rows; otherwise the else branch only disables
            // the Up button.
            if (mServersListView.SelectedIndices.Count > 0 &&
                mServersListView.Items.Count > 1)
            {
                // MultiSelect is off in the designer, so the first selected index is the only one.
                int index = mServersListView.SelectedIndices[0];
                // The top row cannot move up.
                if (index > 0)
                {
                    int s, t;
                    // The moving row is cloned because the original is removed below; itemDown
                    // stays a live reference to the row above, which moves down one place after
                    // the insert.
                    ListViewItem itemUp = (ListViewItem)mServersListView.Items[index].Clone();
                    ListViewItem itemDown = mServersListView.Items[index - 1];

                    // Swaps the order numbers. With rows 1 and 2 showing "2" and "3" and row 2
                    // selected, s is 3 and t is 2; the clone gets "2" now and itemDown gets "3" at
                    // the end, so the order column still counts up from top to bottom.
                    s = GetIndex(itemUp);
                    t = GetIndex(itemDown);

                    itemUp.SubItems[1] = new ListViewItem.ListViewSubItem(itemUp, t.ToString());

                    mServersListView.Items.RemoveAt(index);
                    mServersListView.Items.Insert(index - 1, itemUp);

                    // The matching DMsServer moves the same way, keeping mSourceList aligned with
                    // the rows for SetupCredentials, EditSource and the saved file.
                    if (mSourceList.Count >= index)
                    {
                        DMsServer tmp = mSourceList[index];
                        mSourceList.RemoveAt(index);
                        mSourceList.Insert(index - 1, tmp);
                    }

                    // Reselects the moved row at its new position and scrolls to it, so repeated
                    // clicks keep moving the same server; the selection change also recomputes the
                    // buttons.
                    mServersListView.SelectedIndices.Clear();
                    mServersListView.SelectedIndices.Add(index - 1);
                    mServersListView.EnsureVisible(index - 1);

                    itemDown.SubItems[1] = new ListViewItem.ListViewSubItem(itemDown, s.ToString());
                }
            }
            else
            {
                mUpButton.Enabled = false;
            }
        }

        /// <summary>
        /// Raises Down Click Event.
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnDownButtonClick(object sender, EventArgs e)
        {
            // Mirror of OnUpButtonClick, except that a failed guard leaves the button state
            // unchanged.
            if (mServersListView.SelectedIndices.Count > 0 &&
                mServersListView.Items.Count > 1)
            {
                int t, s;
                int count = mServersListView.Items.Count;
                int index = mServersListView.SelectedIndices[0];

                // The last row cannot move down.
                if (index < count - 1)
                {
                    ListViewItem itemDown = (ListViewItem)mServersListView.Items[index].Clone();
                    ListViewItem itemUp = mServersListView.Items[index + 1];

                    // Here t is the order number of the row below and s that of the selected row.
                    // Rows 0 and 1 showing "1" and "2" with row 0 selected give s = 1 and t = 2,
                    // so the moved clone reads "2" and the row now above it reads "1".
                    t = GetIndex(itemUp);
                    s = GetIndex(itemDown);

                    itemDown.SubItems[1] = new ListViewItem.ListViewSubItem(itemDown, t.ToString());

                    mServersListView.Items.RemoveAt(index);
                    mServersListView.Items.Insert(index + 1, itemDown);

                    //Switch for files lists
                    if (mSourceList.Count >= index)
                    {
                        // Moves the same server one place later in mSourceList, keeping it at the
                        // index of its row.
                        DMsServer tmp = mSourceList[index];
                        mSourceList.RemoveAt(index);
                        mSourceList.Insert(index + 1, tmp);
                    }

                    // Reselects the moved row at its new index and scrolls it into view.
                    mServersListView.SelectedIndices.Clear();
                    mServersListView.SelectedIndices.Add(index + 1);
                    mServersListView.EnsureVisible(index + 1);

                    itemUp.SubItems[1] = new ListViewItem.ListViewSubItem(itemUp, s.ToString());
                }
            }
        }

        /// <summary>
        /// Writes Configuration data to XML file
        /// </summary>
        private void WriteSourceToXmlFile()
        {
            // Builds a fresh server list from the rows as they are currently shown.
            List<DMsServer> d = GetSourceList();

            // For each entry in mSourceList, finds the row-built server it matches under
            // Helpers.Predicates.GetSource and copies the entry's AuthObject onto it; FindIndex
            // returns -1 when nothing matches, and that entry is skipped.
            for (int k = 0; k < mSourceList.Count; k++)
            {
                int s = d.FindIndex(Helpers.Predicates.GetSource(mSourceList[k]));
                if (s > -1 && s < d.Count)
                {
                    d[s].AuthObject = mSourceList[k].AuthObject;
                }
            }

            // The file is written from mSourceList in its current order.
            DMsServersFile.Write(mSourceList);
        }

        /// <summary>
        /// Builds the list of servers from the items shown in the list view.
        /// </summary>
        private List<DMsServer> GetSourceList()
        {
            DMsServer server = null;
            List<DMsServer> d = new List<DMsServer>();
            // Each row becomes a new DMsServer built from column 2, column 4, column 3 and the
            // row's checked state, in that order; an empty view gives an empty list.
            foreach (ListViewItem itemMain in mServersListView.Items)
            {
                server = new DMsServer(itemMain.SubItems[2].Text.Trim(), 
                    itemMain.SubItems[4].Text.Trim(),
                    itemMain.SubItems[3].Text.Trim(), itemMain.Checked);
                d.Add(server);
            }

            return d;
        }

        /// <summary>
        /// Remove Button.
        /// </summary>
        /// <param name="sender">
        /// This is sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void mButtonRemove_Click(object sender, EventArgs e)
        {

            // The check on Items.Count always passes when a row is selected, so the selection is
            // what decides.
            if (mServersListView.SelectedIndices.Count > 0 && mServersListView.Items.Count > 0)
            {
                // The count before removal decides where the selection goes next.
                int mNumberOfItems = mServersListView.Items.Count;
                int index = this.mServersListView.SelectedIndices[0];

                if (index >= 0)
                {
                    // The row and the server at the same index are removed together.
                    mServersListView.Items.RemoveAt(index);
                    mServersListView.SelectedIndices.Clear();
                    
                    if (mSourceList.Count > index)
                    {
                        mSourceList.RemoveAt(index);
                    }

                    // If the removed row was not the last, the row that slid into its place is
                    // selected; otherwise the one above it is. With three rows, removing row 0
                    // selects the new row 0 and removing row 2 selects row 1; removing the only
                    // row leaves nothing selected.
                    if (index < mNumberOfItems - 1 && mNumberOfItems > 1)
                    {
                        mServersListView.SelectedIndices.Add(index);
                        mServersListView.EnsureVisible(index);
                    }
                    else if (index - 1 >= 0)
                    {
                        mServersListView.SelectedIndices.Add(index - 1);
                        mServersListView.EnsureVisible(index - 1);
                    }

                    // If the removed row was the only checked one, the first remaining row is
                    // checked, so at least one server stays active while any remain.
                    if ((mServersListView.Items.Count > 0) && (mServersListView.CheckedItems.Count == 0))
                    {
                        mServersListView.Items[0].Checked = true;
                    }
                }
            }

            // Runs in every case so the buttons match the new selection or are disabled once the
            // list is empty.
            UpdateButtons();
        }

        /// <summary>
        /// Add Click Event.
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void mButtonAdd_Click(object sender, EventArgs e)
        {
            //create managed modal dialog
            using (AddSource dlg = new AddSource(AddSourceDialogStartOption.Add))
            {   
                // The dialog receives the servers as currently shown and the default file name as
                // ForbiddenServerName.
                dlg.SourcesList = this.GetSourceList();
                dlg.ForbiddenServerName = DMsServersFile.DefaultFilename;
                
                //retreives Sources info, and display it into dialog
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    //Add item to the File list.
                    DMsServer source = dlg.GetNewSource();

                    //adding number of items in LV. For removing and adding after
                    int countItem = this.mServersListView.Items.Count + 1;
                    // The new row's order number is one past the current count, so it is "4" when
                    // three rows exist, matching the numbering AddToListView uses.
                    string[] strItem = new string[5];
                    strItem[0] = String.Empty;
                    strItem[1] = countItem.ToString();
                    strItem[2] = source.Path.Trim();
                    strItem[3] = source.Description;
                    strItem[4] = source.Protocol.Trim().ToLower();

                    this.mServersListView.Items.Add(new ListViewItem(strItem, 0));
                    this.mServersListView.Update();

                    // The server is appended right after its row, so the list and the view end
                    // with the same entry.
                    mSourceList.Add(source);
                    UpdateButtons();                    
                }
            }
        }

        /// <summary>
        /// This function updates the buttons(enabled or disabled).
        /// </summary>
        private void UpdateButtons()
        {
            // With no selection, every button that acts on a row is disabled; the Add button is
            // left as it is.
            if (mServersListView.SelectedItems.Count == 0 || this.mServersListView.Items.Count == 0)
            {
                this.mRemoveButton.Enabled = false;
                this.mDownButton.Enabled = false;
                this.mUpButton.Enabled = false;
                this.mValidateButton.Enabled = false;
                this.mEditButton.Enabled = false;
                mCheckIndex.Enabled = false;
            }
            else
            {
                // A row is always selected inside this branch, so Validate, Edit and Check index
                // are enabled here.
                if (mServersListView.SelectedItems.Count > 0)
                {
                    this.mValidateButton.Enabled = true;
                    this.mEditButton.Enabled = true;
                    mCheckIndex.Enabled = true;
                }
                else
                {
                    this.mValidateButton.Enabled = false;
                    this.mEditButton.Enabled = false;
                    mCheckIndex.Enabled = false;
                }

                // Up is enabled unless the first row is selected and Down unless the last is; with
                // a single row, both stay disabled.
                int index = this.mServersListView.SelectedItems[0].Index;
                if (index > 0)
                {
                    mUpButton.Enabled = true;
                }
                else
                {
                    this.mUpButton.Enabled = false;
                }

                if (index < mServersListView.Items.Count - 1)
                {
                    this.mDownButton.Enabled = true;
                }
                else
                {
                    this.mDownButton.Enabled = false;
                }

                // Remove follows the row count, which is at least one inside this branch.
                if (this.mServersListView.Items.Count > 0)
                {
                    this.mRemoveButton.Enabled = true;
                }
                else
                {
                    this.mRemoveButton.Enabled = false;
                }
            }
        }

        /// <summary>
        /// Updates buttons state after item is selected
        /// </summary>
        private void UpdateButtonAfterSelected()
        {
            // Enables or disables the five row buttons together depending on whether anything is
            // selected, without the first-row and last-row checks that UpdateButtons makes.
            if (this.mServersListView.SelectedIndices.Count > 0)
            {
                this.mValidateButton.Enabled = true;
                this.mEditButton.Enabled = true;
                this.mRemoveButton.Enabled = true;
                this.mDownButton.Enabled = true;
                this.mUpButton.Enabled = true;
            }
            else
            {
                this.mEditButton.Enabled = false;
                this.mValidateButton.Enabled = false;
                this.mRemoveButton.Enabled = false;
                this.mDownButton.Enabled = false;
                this.mUpButton.Enabled = false;
            }
        }

        /// <summary>
        /// Sent when the selected index of the server list changes
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnServersListViewSelectedIndexChanged(object sender, EventArgs e)
        {
            // The designer wires this to SelectedIndexChanged, so every selection change,
            // including those made in code, recomputes the buttons.
            this.UpdateButtons();
        }

        /// <summary>
        /// Raises Validate Click Event.
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnValidateClicked(object sender, EventArgs e)
        {
            // Pressing again while validation runs asks the proxy to cancel the stored operation;
            // the completion handler then restores the controls.
            if (this.mIsValidating)
            {
                this.proxy.CancelOperation(this.operationId);
            }
            else
            {
                // Locks every control except the Validate button itself, which now reads Abort and
                // stays clickable.
                this.Cursor = Cursors.WaitCursor;
                this.mValidateButton.Text = LanguageResources.GetString("&Abort");

                this.mUpButton.Enabled = false;
                this.mDownButton.Enabled = false;
                this.mAddButton.Enabled = false;
                this.mRemoveButton.Enabled = false;
                this.mEditButton.Enabled = false;
                this.mOkButton.Enabled = false;
                this.mButtonCancel.Enabled = false;
                this.mCheckIndex.Enabled = false;
                this.mServersListView.Enabled = false;

                // Set before the operation starts, so from now on FormClosing refuses to close the
                // form.
                this.mIsValidating = true;

                if (this.mServersListView.SelectedIndices.Count > 0)
                {
                    int s = this.mServersListView.SelectedIndices[0];

                    ListViewItem item = this.mServersListView.Items[s];
                    // Setup auth object for given source
                    this.SetupCredentials(s);
                    // Stores the row's description from column 3 on FtpHttpStream before the
                    // operation starts.
                    FtpHttpStream.ServerDescription = item.SubItems[3].Text.Trim();
                    //s is index of selected item
                    this.urlAddress = this.AddPrefixAndSuffix(item.SubItems[2].Text.Trim(), item.SubItems[4].Text.Trim());

                    // The urlAddress stored above has no Index/index.xml suffix and is used only
                    // in the result messages; the address actually validated comes from
                    // PrepareUrlAddress.
                    this.StartValidateServer(item.SubItems[4].Text.Trim(),
                            this.PrepareUrlAddress(item.SubItems[2].Text.Trim(), item.SubItems[4].Text.Trim()));
                }
            }
        }

        /// <summary>
        /// Executes validation of given server asynchronously.
        /// </summary>
        /// <param name="protocol">Protocol to be used</param>
        /// <param name="url">Url of the index folder</param>
        private void StartValidateServer(string protocol, string url)
        {
            // Clears the messages from any earlier run before the new operation starts.
            this.errors = new List<ServiceMessage>();
            // The credentials come from TORVATRAAuth as SetupCredentials left them; the returned
            // id is kept in operationId, which both the completion handler and an Abort press use.
            this.operationId = this.proxy.ValidateServer(
                LanguageResources.Language, protocol, url, DriverSettings.TryNumber, TORVATRAAuth.AuthObject, TORVATRAAuth.AskForAuth);

            // A new worker is created for each run, and the completion handler is attached before
            // RunWorkerAsync so the completion cannot be missed.
            this.worker = new MonitorWorker(this.proxy, this.operationId, false);
            this.worker.RunWorkerCompleted += this.OnServerValdiated;
            this.worker.RunWorkerAsync();
        }
        
        /// <summary>
        /// Raised when asynchronous validation of server completed
        /// </summary>
        /// <param name="sender">The source</param>
        /// <param name="e">Run worker completed event args</param>
        private void OnServerValdiated(object sender, RunWorkerCompletedEventArgs e)
        {
            // Detaches the handler from this run's worker; the next run creates its own worker.
            this.worker.RunWorkerCompleted -= this.OnServerValdiated;

            // The results are read from the proxy by operationId, replacing the list cleared in
            // StartValidateServer.
            this.errors = this.proxy.GetOperationMessages(this.operationId);

            OperationState? state = this.proxy.GetOperationState(this.operationId);

            // No message is shown for an interrupted operation or when the proxy returns no
            // messages; otherwise only the first message's error type is examined.
            if (state != OperationState.Interrupted && this.errors != null && this.errors.Count > 0)
            {
                TORVATRA.MVP.OperationCompletedEventArgs ocea = new TORVATRA.MVP.OperationCompletedEventArgs(this.errors[0].ErrorType, false, e.Cancelled);
                // ValidationFailed shows a warning that joins the stored URL with the
                // index-not-found text; None reports the URL as valid; any other type shows
                // nothing.
                if (ocea.Data == ServiceMessageErrorType.ValidationFailed)
                {
                    Framework.MessageBox.Show(
                        this,
                        string.Format("{0} {1}", string.Format(LanguageResources.GetString("TheServerAddressURLIsNotValid"), this.urlAddress), LanguageResources.GetString("IndexFileNotFound")),
                        LanguageResources.GetString("Warning"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Warning);
                }
                else if (ocea.Data == ServiceMessageErrorType.None)
                {
                    Framework.MessageBox.Show(
                        this,
                        string.Format(LanguageResources.GetString("TheServerAddressURLIsValid"), this.urlAddress),
                        LanguageResources.GetString("Information"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information);
                }
            }

            // The controls are restored in every case, including after an abort or a failure, and
            // clearing mIsValidating lets the form close again.
            this.mValidateButton.Text = LanguageResources.GetString("&Validate");

            this.mUpButton.Enabled = true;
            this.mDownButton.Enabled = true;
            this.mAddButton.Enabled = true;
            this.mRemoveButton.Enabled = true;
            this.mEditButton.Enabled = true;
            this.mOkButton.Enabled = true;
            this.mButtonCancel.Enabled = true;
            this.mCheckIndex.Enabled = true;
            this.mServersListView.Enabled = true;

            this.mIsValidating = false;
            this.Cursor = Cursors.Default;
        }
       
         /// <summary>
        /// This method creates url, concatanate path and protocol.
        /// </summary>
        /// <param name="sourceName">Source file name.</param>
        /// <param name="protocol">Protocol name</param>
        /// <returns>An concatenated string or null in case of an error.</returns>
        private string AddPrefixAndSuffix(string sourceName, string protocol)
        {
            try
            {
                UriBuilder uriBuilder = new UriBuilder(protocol, Path.GetPathRoot(sourceName), -1, sourceName);
                return uriBuilder.Uri.AbsoluteUri;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Prepares Url address for validating in format "filename:///Index/index.xml"
        /// </summary>
        /// <param name="sourceName">The source name.</param>
        /// <param name="protocol">The protocol name</param>
        /// <returns>Url Address</returns>
        private string PrepareUrlAddress(string sourceName, string protocol)
        {
            try
            {
                string url = sourceName;
                // These case-sensitive checks strip a trailing index.xml file name and then a
                // trailing Index folder, so "x/Index/index.xml", "x/Index" and "x" all reduce to x
                // before "Index/index.xml" is appended.
                if (url.EndsWith("index.xml"))
                {
                    url = Path.GetDirectoryName(url);
                }

                if (url.EndsWith("Index"))
                {
                    url = Path.GetDirectoryName(url);
                }

                // If AddPrefixAndSuffix returned null, Path.Combine throws and the catch returns
                // null, so StartValidateServer can receive a null url.
                return Path.Combine(this.AddPrefixAndSuffix(url, protocol), "Index/index.xml");
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Updates the active flag of the source whose list view item is checked or unchecked.
        /// </summary>
        /// <param name="sender">
        /// This is sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnServersListViewItemCheck(object sender, ItemCheckEventArgs e)
        {
            // Ignored until the first mouse press on the list sets mListEvent, which this class
            // never sets back to false. After that, each check change, whether from a click or
            // from code such as mButtonRemove_Click, copies the new state onto the server at the
            // same index.
            if (this.mListEvent == true)
            {
                //if selected item is not out of range and checkbox for selected
                //item is checked/unchecked then set Import property
                if (mSourceList.Count > e.Index)
                {
                    //set or unset import property 
                    mSourceList[e.Index].Check = (e.NewValue == CheckState.Checked);
                }
            }
        }

        /// <summary>
        /// Handles the MouseDown event of the servers list view.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">An <see cref="System.Windows.Forms.MouseEventArgs"/> instance containing the event data.</param>
        private void OnServersListViewMouseDown(object sender, MouseEventArgs e)
        {
            // Remembers the selected row as the click begins, so mServersListView_MouseUp can
            // restore it if the click lands on empty space and clears the selection.
            mListEvent = true;
            if (mServersListView.SelectedItems.Count > 0)
            {
                selectedNum = this.mServersListView.SelectedItems[0].Index;
            }
        }

        /// <summary>
        /// Raises mouse Double Click Event.
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnServersListViewMouseDoubleClick(object sender, MouseEventArgs e)
        {
            // A left double-click toggles the row's checkbox and then opens the edit dialog; the
            // toggle goes through ItemCheck first, so EditSource reads the new Check value and
            // keeps it.
            if (e.Button == MouseButtons.Left && mServersListView.SelectedItems.Count > 0)
            {   //Change state of CHECK BOX dunamicly
                mServersListView.Items[mServersListView.SelectedIndices[0]].Checked =
                    !mServersListView.Items[mServersListView.SelectedIndices[0]].Checked;
                this.EditSource();
            }
        }

        /// <summary>
        /// This function opens the AddSource dialog box, and Edit button makes modifications on DMsServer list.
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnButtonEditClick(object sender, EventArgs e)
        {
            // Guarded because EditSource reads SelectedIndices[0] without checking for a
            // selection.
            if (mServersListView.SelectedItems.Count > 0)
            {
                this.EditSource();
            }
        }

        /// <summary>
        /// Starts editing the selected URL
        /// </summary>
        private void EditSource()
        {
            // The selected row index is used directly as the index into mSourceList, so the two
            // must be aligned.
            int selectedIndex = mServersListView.SelectedIndices[0];
            DMsServer source = mSourceList[selectedIndex];
            // The active flag is saved before the dialog opens and is put back on the server the
            // dialog returns.
            bool chk = source.Check;

            int index = -1;
            // Maps the protocol to the dialog's choice index, ignoring case: "FTP" gives 0, "Http"
            // gives 1 and anything else gives 2.
            if (source.Protocol.ToLower().Equals("ftp"))
            {
                index = 0;
            }
            else if (source.Protocol.ToLower().Equals("http"))
            {
                index = 1;
            }
            else
            {
                index = 2;
            }

            using (AddSource dlg = new AddSource(
                source.Path, index, source.Description, source.AuthObject))
            {
                // The dialog gets the same inputs as in mButtonAdd_Click.
                dlg.SourcesList = this.GetSourceList();
                dlg.ForbiddenServerName = DMsServersFile.DefaultFilename;

                //changing edited list view item
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // The edited row keeps its position, so its order number is recomputed from
                    // the index; row 2 shows "3".
                    int countItem = selectedIndex + 1;
                    DMsServer newSource = dlg.GetNewSource();

                    ListViewItem itemEditedItem;
                    itemEditedItem = mServersListView.Items[selectedIndex];
                    itemEditedItem.SubItems[0].Text = String.Empty;
                    itemEditedItem.SubItems[1].Text = countItem.ToString();
                    itemEditedItem.SubItems[2].Text = newSource.Path.Trim();
                    itemEditedItem.SubItems[3].Text = newSource.Description;
                    itemEditedItem.SubItems[4].Text = newSource.Protocol.Trim().ToLower();
                    mServersListView.Update();

                    // The returned server replaces the old entry at the same index and receives
                    // the saved active flag.
                    mSourceList[selectedIndex] = newSource;
                    mSourceList[selectedIndex].Check = chk;
                    UpdateButtons();
                }
            }
        }

        /// <summary>
        /// Raises Ok Button Click Event.
        /// </summary>
        /// <param name="sender">
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnOkButtonClick(object sender, EventArgs e)
        {
            // The button's DialogResult ends the modal dialog, so the save is done here, under a
            // wait cursor.
            this.Cursor = Cursors.WaitCursor;

            //write source lists to the xml files
            this.WriteSourceToXmlFile();

            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Mouse Up event.
        /// </summary>
        /// <param name="sender">
        /// This is sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void mServersListView_MouseUp(object sender, MouseEventArgs e)
        {
            // An empty list has nothing to restore.
            if (mServersListView.Items.Count == 0)
            {
                return;
            }

            // A click on empty space clears the selection, so the row remembered at MouseDown is
            // selected again, or row 0 when that index no longer exists, for example selectedNum 2
            // after the list has shrunk to two rows.
            if (mServersListView.SelectedItems.Count == 0)
            {
                if (selectedNum > mServersListView.Items.Count - 1)
                {
                    mServersListView.Items[0].Selected = true;
                    return;
                }

                mServersListView.Items[selectedNum].Selected = true;
            }
        }

        /// <summary>
        /// Raises Check Index Click Event.
        /// </summary>
        /// <param name="sender"> 
        /// This is the sender.
        /// </param>
        /// <param name="e">
        /// Event Args.
        /// </param>
        private void OnCheckIndexClicked(object sender, EventArgs e)
        {
            // Follows the same pattern as OnValidateClicked: a press while checking cancels;
            // otherwise the controls lock and this button becomes Abort.
            if (mIsCheckingIndex)
            {
                this.proxy.CancelOperation(this.operationId);
            }
            else
            {
                this.Cursor = Cursors.WaitCursor;
                mCheckIndex.Text = LanguageResources.GetString("&Abort");

                this.mUpButton.Enabled = false;
                this.mDownButton.Enabled = false;
                this.mAddButton.Enabled = false;
                this.mRemoveButton.Enabled = false;
                this.mEditButton.Enabled = false;
                this.mOkButton.Enabled = false;
                this.mButtonCancel.Enabled = false;
                this.mValidateButton.Enabled = false;
                this.mServersListView.Enabled = false;

                this.mIsCheckingIndex = true;

                if (this.mServersListView.SelectedIndices.Count > 0)
                {
                    //get first selected
                    int s = this.mServersListView.SelectedIndices[0];
                    ListViewItem item = this.mServersListView.Items[s];
                    // Setup auth object for given source
                    this.SetupCredentials(s);

                    // Unlike validation, the raw path from column 2 is passed on without going
                    // through PrepareUrlAddress.
                    FtpHttpStream.ServerDescription = item.SubItems[3].Text.Trim();

                    //s is index of selected item
                    this.StartCheckIndex(item.SubItems[4].Text.Trim(), item.SubItems[2].Text.Trim());
                }
            }
        }

        /// <summary>
        /// Executes index checking of given server asynchronously
        /// </summary>
        /// <param name="protocol">Prootocol to be used</param>
        /// <param name="url">Url of the index folder</param>
        private void StartCheckIndex(string protocol, string url)
        {
            // Mirrors StartValidateServer, but calls CheckServerIndex, which also receives
            // DriverSettings.TempReportsDataPath, and completes in OnServerIndexChecked.
            this.errors = new List<ServiceMessage>();
            this.operationId = this.proxy.CheckServerIndex(
                LanguageResources.Language, protocol, url, DriverSettings.TryNumber, TORVATRAAuth.AuthObject, TORVATRAAuth.AskForAuth, DriverSettings.TempReportsDataPath);

            this.worker = new MonitorWorker(this.proxy, this.operationId, false);
            this.worker.RunWorkerCompleted += this.OnServerIndexChecked;
            this.worker.RunWorkerAsync();
        }

        /// <summary>
        /// Raised when asynchronous checking of index completed
        /// </summary>
        /// <param name="sender">The source</param>
        /// <param name="e">Run worker completed event args</param>
        private void OnServerIndexChecked(object sender, RunWorkerCompletedEventArgs e)
        {
            // Detaches from this run's worker, as OnServerValdiated does.
            this.worker.RunWorkerCompleted -= this.OnServerIndexChecked;

            this.errors = this.proxy.GetOperationMessages(this.operationId);

            OperationState? state = this.proxy.GetOperationState(this.operationId);

            // An interrupted check shows nothing. Otherwise a null or empty message list counts as
            // success and shows the consistency notice, while returned messages produce a warning
            // only when the first is FolderInitialisationFailed, showing that message's own text.
            if (state != OperationState.Interrupted)
            {
                if (this.errors != null && this.errors.Count > 0)
                {
                    TORVATRA.MVP.OperationCompletedEventArgs ocea = new TORVATRA.MVP.OperationCompletedEventArgs(this.errors[0].ErrorType, false, e.Cancelled);
                    if (ocea.Data == ServiceMessageErrorType.FolderInitialisationFailed)
                    {
                        Framework.MessageBox.Show(this, this.errors[0].Message, LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
                else
                {
                    Framework.MessageBox.Show(this, LanguageResources.GetString("ContentIsConsistentWithIndex"), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }

            // Restores the caption exactly as SetControlsTextInCurentLanguage builds it, then
            // re-enables every control that was locked at the start.
            mCheckIndex.Text = "&" + LanguageResources.GetString("CheckIndex");
            this.mUpButton.Enabled = true;
            this.mDownButton.Enabled = true;
            this.mAddButton.Enabled = true;
            this.mRemoveButton.Enabled = true;
            this.mEditButton.Enabled = true;
            this.mOkButton.Enabled = true;
            this.mButtonCancel.Enabled = true;
            this.mValidateButton.Enabled = true;
            this.mServersListView.Enabled = true;

            // Clearing the flag lets the form close again.
            this.mIsCheckingIndex = false;
            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Prevents form closing if the index is checking or server configuration is validating
        /// </summary>
        /// <param name="sender">The source</param>
        /// <param name="e">Form closing event args</param>
        private void AdvancedConfigurationSite_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Cancels any close request while either operation runs; closing becomes possible once
            // the matching completion handler clears its flag.
            if (this.mIsCheckingIndex)
            {
                e.Cancel = true;
            }

            if (this.mIsValidating)
            {
                e.Cancel = true;
            }
        }

       /// <summary>
       /// When disposing explicitly, releases the designer container and the file indexer created
       /// with the form; the base call runs in both cases.
       /// </summary>
       protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }

                if (fileIndexer != null)
                {
                    fileIndexer.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(AdvancedConfigurationSite));
            this.mServersListView = new ListView();
            this.mActiveColumnHeader = new ColumnHeader();
            this.mNumberColumnHeader = new ColumnHeader();
            this.mSiteColumnHeader = new ColumnHeader();
            this.mNameColumnHeader = new ColumnHeader();
            this.mProtocolColumnHeader = new ColumnHeader();
            this.mUpButton = new Button();
            this.mDownButton = new Button();
            this.mOkButton = new Button();
            this.mLabel = new Label();
            this.mButtonCancel = new Button();
            this.mPictureBox = new PictureBox();
            this.mRemoveButton = new Button();
            this.mAddButton = new Button();
            this.mTableLayoutPanel1 = new TableLayoutPanel();
            this.mTableLayoutPanel2 = new TableLayoutPanel();
            this.mValidateButton = new Button();
            this.mEditButton = new Button();
            this.mCheckIndex = new Button();
            ((ISupportInitialize)this.mPictureBox).BeginInit();
            this.mTableLayoutPanel1.SuspendLayout();
            this.mTableLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // mServersListView
            // 
            this.mServersListView.CheckBoxes = true;
            this.mServersListView.Columns.AddRange(new ColumnHeader[] {
                this.mActiveColumnHeader,
                this.mNumberColumnHeader,
                this.mSiteColumnHeader,
                this.mNameColumnHeader,
                this.mProtocolColumnHeader});
            this.mServersListView.Dock = DockStyle.Fill;
            this.mServersListView.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.mServersListView.FullRowSelect = true;
            this.mServersListView.GridLines = true;
            this.mServersListView.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            this.mServersListView.HideSelection = false;
            this.mServersListView.Location = new Point(3, 3);
            this.mServersListView.MultiSelect = false;
            this.mServersListView.Name = "mServersListView";
            this.mTableLayoutPanel2.SetRowSpan(this.mServersListView, 7);
            this.mServersListView.Size = new Size(519, 225);
            this.mServersListView.TabIndex = 0;
            this.mServersListView.UseCompatibleStateImageBehavior = false;
            this.mServersListView.View = View.Details;
            this.mServersListView.ItemCheck += new ItemCheckEventHandler(this.OnServersListViewItemCheck);
            this.mServersListView.SelectedIndexChanged += new EventHandler(this.OnServersListViewSelectedIndexChanged);
            this.mServersListView.MouseDoubleClick += new MouseEventHandler(this.OnServersListViewMouseDoubleClick);
            this.mServersListView.MouseDown += new MouseEventHandler(this.OnServersListViewMouseDown);
            this.mServersListView.MouseUp += new MouseEventHandler(this.mServersListView_MouseUp);
            // 
            // mActiveColumnHeader
            // 
            this.mActiveColumnHeader.Text = "Active";
            this.mActiveColumnHeader.Width = 45;
            // 
            // mNumberColumnHeader
            // 
            this.mNumberColumnHeader.Text = "Order";
            this.mNumberColumnHeader.Width = 45;
            // 
            // mSiteColumnHeader
            // 
            this.mSiteColumnHeader.Text = "Site";
            this.mSiteColumnHeader.Width = 138;
            // 
            // mNameColumnHeader
            // 
            this.mNameColumnHeader.Text = "Name";
            this.mNameColumnHeader.Width = 90;
            // 
            // mProtocolColumnHeader
            // 
            this.mProtocolColumnHeader.Text = "Protocol";
            this.mProtocolColumnHeader.Width = 82;
            // 
            // mUpButton
            // 
            this.mUpButton.AutoSize = true;
            this.mUpButton.BackColor = SystemColors.Control;
            this.mUpButton.Dock = DockStyle.Fill;
            this.mUpButton.Location = new Point(528, 3);
            this.mUpButton.Name = "mUpButton";
            this.mUpButton.Size = new Size(88, 27);
            this.mUpButton.TabIndex = 1;
            this.mUpButton.Text = "&Up";
            this.mUpButton.UseVisualStyleBackColor = true;
            this.mUpButton.Click += new EventHandler(this.OnUpButtonClick);
            // 
            // mDownButton
            // 
            this.mDownButton.AutoSize = true;
            this.mDownButton.BackColor = SystemColors.Control;
            this.mDownButton.Dock = DockStyle.Fill;
            this.mDownButton.Location = new Point(528, 36);
            this.mDownButton.Name = "mDownButton";
            this.mDownButton.Size = new Size(88, 27);
            this.mDownButton.TabIndex = 2;
            this.mDownButton.Text = "&Down";
            this.mDownButton.UseVisualStyleBackColor = true;
            this.mDownButton.Click += new EventHandler(this.OnDownButtonClick);
            // 
            // mOkButton
            // 
            this.mOkButton.DialogResult = DialogResult.OK;
            this.mOkButton.Location = new Point(488, 3);
            this.mOkButton.Name = "mOkButton";
            this.mOkButton.Size = new Size(73, 25);
            this.mOkButton.TabIndex = 1;
            this.mOkButton.Text = "OK";
            this.mOkButton.UseVisualStyleBackColor = true;
            this.mOkButton.Click += new EventHandler(this.OnOkButtonClick);
            // 
            // mLabel
            // 
            this.mLabel.AutoSize = true;
            this.mLabel.Font = new Font("Tahoma", 14.25F, FontStyle.Bold, GraphicsUnit.Point, 238);
            this.mLabel.Location = new Point(7, 106);
            this.mLabel.Name = "mLabel";
            this.mLabel.Size = new Size(191, 23);
            this.mLabel.TabIndex = 0;
            this.mLabel.Text = "Please choose site.";
            // 
            // mButtonCancel
            // 
            this.mButtonCancel.BackgroundImageLayout = ImageLayout.Center;
            this.mButtonCancel.DialogResult = DialogResult.Cancel;
            this.mButtonCancel.Location = new Point(567, 3);
            this.mButtonCancel.Name = "mButtonCancel";
            this.mButtonCancel.Size = new Size(73, 25);
            this.mButtonCancel.TabIndex = 2;
            this.mButtonCancel.Text = "Cancel";
            this.mButtonCancel.UseVisualStyleBackColor = true;
            // 
            // mPictureBox
            // 
            this.mPictureBox.Dock = DockStyle.Top;
            this.mPictureBox.Image = global::TORVATRA.Properties.Resources.torvatra2;
            this.mPictureBox.Location = new Point(0, 0);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new Size(643, 103);
            this.mPictureBox.TabIndex = 7;
            this.mPictureBox.TabStop = false;
            // 
            // mRemoveButton
            // 
            this.mRemoveButton.AutoSize = true;
            this.mRemoveButton.BackColor = SystemColors.Control;
            this.mRemoveButton.Dock = DockStyle.Fill;
            this.mRemoveButton.Location = new Point(528, 135);
            this.mRemoveButton.Name = "mRemoveButton";
            this.mRemoveButton.Size = new Size(88, 27);
            this.mRemoveButton.TabIndex = 5;
            this.mRemoveButton.Text = "&Remove";
            this.mRemoveButton.UseVisualStyleBackColor = true;
            this.mRemoveButton.Click += new EventHandler(this.mButtonRemove_Click);
            // 
            // mAddButton
            // 
            this.mAddButton.AutoSize = true;
            this.mAddButton.BackColor = SystemColors.Control;
            this.mAddButton.Dock = DockStyle.Fill;
            this.mAddButton.Location = new Point(528, 69);
            this.mAddButton.Name = "mAddButton";
            this.mAddButton.Size = new Size(88, 27);
            this.mAddButton.TabIndex = 3;
            this.mAddButton.Text = "&Add";
            this.mAddButton.UseVisualStyleBackColor = true;
            this.mAddButton.Click += new EventHandler(this.mButtonAdd_Click);
            // 
            // mTableLayoutPanel1
            // 
            this.mTableLayoutPanel1.AutoSize = true;
            this.mTableLayoutPanel1.BackColor = SystemColors.Control;
            this.mTableLayoutPanel1.ColumnCount = 4;
            this.mTableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanel1.Controls.Add(this.mOkButton, 2, 0);
            this.mTableLayoutPanel1.Controls.Add(this.mButtonCancel, 3, 0);
            this.mTableLayoutPanel1.Dock = DockStyle.Bottom;
            this.mTableLayoutPanel1.Location = new Point(0, 369);
            this.mTableLayoutPanel1.Name = "mTableLayoutPanel1";
            this.mTableLayoutPanel1.RowCount = 1;
            this.mTableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel1.Size = new Size(643, 31);
            this.mTableLayoutPanel1.TabIndex = 2;
            // 
            // mTableLayoutPanel2
            // 
            this.mTableLayoutPanel2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.mTableLayoutPanel2.ColumnCount = 2;
            this.mTableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanel2.Controls.Add(this.mValidateButton, 1, 5);
            this.mTableLayoutPanel2.Controls.Add(this.mServersListView, 0, 0);
            this.mTableLayoutPanel2.Controls.Add(this.mUpButton, 1, 0);
            this.mTableLayoutPanel2.Controls.Add(this.mRemoveButton, 1, 4);
            this.mTableLayoutPanel2.Controls.Add(this.mDownButton, 1, 1);
            this.mTableLayoutPanel2.Controls.Add(this.mAddButton, 1, 2);
            this.mTableLayoutPanel2.Controls.Add(this.mEditButton, 1, 3);
            this.mTableLayoutPanel2.Controls.Add(this.mCheckIndex, 1, 6);
            this.mTableLayoutPanel2.Location = new Point(12, 134);
            this.mTableLayoutPanel2.Name = "mTableLayoutPanel2";
            this.mTableLayoutPanel2.RowCount = 7;
            this.mTableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel2.Size = new Size(619, 231);
            this.mTableLayoutPanel2.TabIndex = 1;
            // 
            // mValidateButton
            // 
            this.mValidateButton.AutoSize = true;
            this.mValidateButton.BackColor = SystemColors.Control;
            this.mValidateButton.Dock = DockStyle.Fill;
            this.mValidateButton.Location = new Point(528, 168);
            this.mValidateButton.Name = "mValidateButton";
            this.mValidateButton.Size = new Size(88, 27);
            this.mValidateButton.TabIndex = 6;
            this.mValidateButton.Text = "&Validate";
            this.mValidateButton.UseVisualStyleBackColor = true;
            this.mValidateButton.Click += new EventHandler(this.OnValidateClicked);
            // 
            // mEditButton
            // 
            this.mEditButton.BackColor = SystemColors.Control;
            this.mEditButton.Dock = DockStyle.Fill;
            this.mEditButton.Location = new Point(528, 102);
            this.mEditButton.Name = "mEditButton";
            this.mEditButton.Size = new Size(88, 27);
            this.mEditButton.TabIndex = 4;
            this.mEditButton.Text = "&Edit";
            this.mEditButton.UseVisualStyleBackColor = true;
            this.mEditButton.Click += new EventHandler(this.OnButtonEditClick);
            // 
            // mCheckIndex
            // 
            this.mCheckIndex.AutoSize = true;
            this.mCheckIndex.BackColor = SystemColors.Control;
            this.mCheckIndex.Dock = DockStyle.Fill;
            this.mCheckIndex.Location = new Point(528, 201);
            this.mCheckIndex.Name = "mCheckIndex";
            this.mCheckIndex.Size = new Size(88, 27);
            this.mCheckIndex.TabIndex = 7;
            this.mCheckIndex.Text = "&Check index";
            this.mCheckIndex.UseVisualStyleBackColor = true;
            this.mCheckIndex.Click += new EventHandler(this.OnCheckIndexClicked);
            // 
            // AdvancedConfigurationSite
            // 
            this.AcceptButton = this.mOkButton;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.White;
            this.CancelButton = this.mButtonCancel;
            this.ClientSize = new Size(643, 400);
            this.Controls.Add(this.mTableLayoutPanel2);
            this.Controls.Add(this.mTableLayoutPanel1);
            this.Controls.Add(this.mPictureBox);
            this.Controls.Add(this.mLabel);
            this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AdvancedConfigurationSite";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Advanced Configuration";
            this.FormClosing += new FormClosingEventHandler(this.AdvancedConfigurationSite_FormClosing);
            ((ISupportInitialize)this.mPictureBox).EndInit();
            this.mTableLayoutPanel1.ResumeLayout(false);
            this.mTableLayoutPanel2.ResumeLayout(false);
            this.mTableLayoutPanel2.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
