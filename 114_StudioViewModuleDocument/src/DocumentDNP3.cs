/*
 * Shows a settings file as a docked tree of groups and settings, and lets the user edit values and
 * user notes, then save, print, search and filter them. A DocumentDNP3Presenter holds the file
 * proxy, the modified flag and the load, save, send and extract work, and calls back into this
 * view through ShowData, SetViewState, SetProgress and UpdateView. ShowData rebuilds
 * mItemsDictionary, which maps each shown setting element to its tree node; validation, search,
 * filtering, printing and flag clearing all walk that index. The Edit helpers write a new value to
 * the setting and then call IndicateValueChanges, which colours and flags the node and its
 * ancestors before UpdateView re-applies the filters. Save and Save As both run ValidateSettings
 * first, which checks IP address settings against their masks before anything is written.
 */
using Studio.MsgBox;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Net;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Melrovex.TreeListView;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using StudioDataModel = Studio.Data.Model;
using Studio.Logger;
using Studio.Settings;
using Studio.View.Controls;
using Studio.View.Controls.Dialog;
using Studio.View.Library;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Document
{
    public class DocumentDNP3 : AbstractFileDocument, IDocumentDNP3View
    {
        /// <summary>
        /// Setting names compared with exact, case-sensitive Equals in ValidateSettings and
        /// GetIpAddressListForValidation, and also placed into the mismatch error text. A setting
        /// whose name differs in case or spacing is ignored by both checks.
        /// </summary>
        protected const string TEXT_IP_ADDRESS = "IP Address";
        protected const string TEXT_CLIENT_IP_ADDRESS = "Client IP Address";
        protected const string TEXT_SUBNET_MASK = "Subnet Mask";

        #region Members

        /// <summary>
        /// Created first in the constructor and never replaced. IsModified, FileProxy and all load,
        /// save and device work are delegated to it, so it must exist before any handler runs.
        /// </summary>
        private DocumentDNP3Presenter mPresenter;
        /// <summary>
        /// Set only by StopCheckingModification and never cleared in this class. Once it is true,
        /// CheckModification returns true without asking, so closing or reloading drops unsaved
        /// edits without a prompt.
        /// </summary>
        private bool mIsStopedCheckingModification;
        private ContextMenuStrip mContextMenu;
        /// <summary>
        /// Static, so every instance shares it. Each instance's Initialize replaces it with a new
        /// bold 8-point font in the list view's family, and ShowGroup applies it only to top-level
        /// group nodes.
        /// </summary>
        private static Font mBoldFont;
        /// <summary>
        /// Index of every element that ShowData puts in the tree, ordered by
        /// SettingElementComparer. In a SortedDictionary, adding an element the comparer treats as
        /// equal to an existing key makes Add throw; ShowData catches and logs that, which leaves
        /// the tree partly built. Iteration follows the comparer's order, not the tree's order.
        /// </summary>
        private SortedDictionary<ISettingElement, TreeListNode> mItemsDictionary;
        private PrintDocument mPrintDocument;
        /// <summary>
        /// Read only in Initialize, where it sets the Send toolbar button's visibility. With false
        /// the button stays hidden.
        /// </summary>
        private bool mSendVisible = false;
        /// <summary>
        /// Index of the currently selected search hit. -1 means no hit has been shown yet, so the
        /// first SelectNextResult call lands on index 0.
        /// </summary>
        private int mSearchStartPosition = 0;
        /// <summary>
        /// Lower-cased search text, captured on each text change. DoSearch compares lower-cased
        /// cell text against it.
        /// </summary>
        private string mSearachText;
        /// <summary>
        /// Null means the search has not run for the current text. An empty array means it ran and
        /// found nothing, and Enter then does nothing until the text changes.
        /// </summary>
        private TreeListNode[] mSearchResults;
        #endregion

        #region Properties

        /// <summary>
        /// Gives derived documents access to the presenter that owns the file and the modified
        /// state.
        /// </summary>
        protected DocumentDNP3Presenter Presenter
        {
            get { return mPresenter; }
        }

        /// <summary>
        /// The setter passes the proxy to the presenter first, because OnSetFileProxy reads
        /// IsExternalFile from the presenter. It then rebuilds the print document through
        /// OnSetFileProxy.
        /// </summary>
        public IFileProxy FileProxy
        {
            get { return mPresenter.FileProxy; }
            set
            {
                mPresenter.FileProxy = value;
                OnSetFileProxy(value);
            }
        }

        public TreeListView TreeListView
        {
            get { return mListView; }
        }
        #endregion

        #region Virtual methods

        /// <summary>
        /// Creates a new print document for the proxy and hides the Save button for external files,
        /// so Save As is the only way to write those. The base handler runs in finally, so it still
        /// receives the proxy if the device lookup or print document creation throws.
        /// </summary>
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            try
            {
                string model = string.Empty;
                DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();
                if (device != null)
                    model = device.Model;
                PrintDocument = CreateNewPrintDocument(proxy, this);

                if (mPresenter.IsExternalFile)
                {
                    mTSBSave.Available = false;
                }
            }
            finally
            {
                base.OnSetFileProxy(proxy);
            }
        }

        /// <summary>
        /// Alternative virtual factory that builds a FileDnp3PrintDocument from a proxy name and a
        /// device model instead of the proxy itself.
        /// </summary>
        protected virtual PrintDocument CreateNewPrintDocument(string proxyName, string deviceModel, DocumentDNP3 documentSettings)
        {
            return new FileDnp3PrintDocument(proxyName, deviceModel, documentSettings);
        }

        /// <summary>
        /// Factory called by OnSetFileProxy and after Save As. It builds a
        /// PrintableFileDNP3Document from the proxy and this view.
        /// </summary>
        protected virtual PrintDocument CreateNewPrintDocument(IFileProxy proxy, DocumentDNP3 documentSettings)
        {
            return new PrintableFileDNP3Document(proxy, this);
        }

        #endregion
        /// <summary>
        /// Dirty flag for the context menu. SelectNodeContextMenu recomputes item visibility only
        /// while it is true, and selection changes, Expand and Collapse set it again. Its starting
        /// value of true lets the call in InitializeContextMenu build the menu once.
        /// </summary>
        private bool mRebuildContextMenu = true;

        #region Constructors & Initialization
        /// <summary>
        /// Call order matters. InitializeComponent creates components and the controls that
        /// InitializeContextMenu, Initialize and InitializeFilters use. ChangeLanguage runs last
        /// because it translates the columns added by Initialize and the filter menu items added by
        /// InitializeFilters.
        /// </summary>
        public DocumentDNP3()
        {
            mPresenter = new DocumentDNP3Presenter(this);
            mItemsDictionary = new SortedDictionary<ISettingElement, TreeListNode>(new SettingElementComparer());

            InitializeComponent();
            InitializeContextMenu();
            Initialize();
            InitializeFilters();
            InitializeCommands();
            ShowHeader(mTSBShowHeader.Checked);
            // Expand all and Collapse all are removed from the toolbar, but their handlers can
            // still be reached from the context menu.
            mTSBExpandAll.Available = false;
            mTSBCollapseAll.Available = false;

            ChangeLanguage(LanguageResources.Manager);
        }

        /// <summary>
        /// Adds node images in a fixed order that other methods use by index: 0 blank, 1 protect
        /// icon for a disabled setting, 2 web, 3 closed folder and 4 open folder for groups, 5 red
        /// flag for a changed value, 6 blue flag for a changed note. RemoveAllModifyFlags treats
        /// any index of 5 or more as a flag.
        /// </summary>
        void Initialize()
        {
            mToolStripCmd.Renderer = new RoundLessToolStripRenderer();

            mBoldFont = new Font(mListView.Font.FontFamily.Name, 8, FontStyle.Bold);
            // A blank 16x16 bitmap at index 0 means enabled settings show no visible icon.
            mSmallImages.Images.Add(new Bitmap(16, 16));
            mSmallImages.Images.Add(Properties.Resources.ProtectFormHS);
            mSmallImages.Images.Add(Properties.Resources.Web);
            mSmallImages.Images.Add(Properties.Resources.FolderClosed);
            mSmallImages.Images.Add(Properties.Resources.FolderOpen);
            mSmallImages.Images.Add(Properties.Resources.Flag_redHS);
            mSmallImages.Images.Add(Properties.Resources.Flag_blueHS);

            // Layout is suspended while the progress panel and list view are set up, and resumed
            // at the end without forcing a layout pass.
            SuspendLayout();

            progressPanel.SuspendLayout();
            progressPanel.Dock = DockStyle.Fill;
            progressPanel.Label = LanguageResources.GetString("Loading");
            // The panel's Cancel either closes the document or aborts the presenter's work; see
            // OnProgressCancel.
            progressPanel.Cancel += OnProgressCancel;
            progressPanel.Style = ProgressBarStyle.Blocks;
            progressPanel.ResumeLayout();

            mListView.SuspendLayout();

            // Three columns. Column 0 holds the name, column 1 the value that UpdateView reads
            // back through SubItems[1], and column 2 the user note that
            // EditSelectedItemDescription writes through SubItems[2].
            mListView.Columns.Add(LanguageResources.GetString("Name"), 250, HorizontalAlignment.Left);
            mListView.Columns.Add(LanguageResources.GetString("Value"), 150, HorizontalAlignment.Left);
            mListView.Columns.Add(LanguageResources.GetString("UserNote"), 100, HorizontalAlignment.Left);

            mListView.FullRowSelect = true;
            mListView.ShowGroups = false;
            mListView.GridLines = true;
            mListView.ResumeLayout();
            mListView.SmallImageList = mSmallImages;

            mTSBSend.Visible = mSendVisible;
            mTSBRefreshView.Visible = false;
            ResumeLayout(false);
        }

        private void OnNodeToogled(object sender, TreeListNodeEventArgs e)
        {
        }

        /// <summary>
        /// Overridable hook that adds the DNP-specific filters. Whether each filter gets a View
        /// menu entry depends on its Configurable flag, which InitializeFilters checks afterwards.
        /// ChangeLanguage uses each filter name as a resource key.
        /// </summary>
        protected virtual void OnInitializeFilters(FiltersCollection filters)
        {
            mListView.Filters.Add(new DNPOnlyModifiedSettingsFilter("OnlyModifiedSettings"));
            mListView.Filters.Add(new DNPOnlyEditableSettingsFilter("OnlyEditableSettings"));
        }

        /// <summary>
        /// OnlyVisibleSettingElementsFilter is added before the hook, so it is present whatever an
        /// override adds. Each configurable filter gets a checkable menu item whose Tag holds the
        /// filter; OnFilterCheckedChanged and ChangeLanguage read the filter back from that Tag.
        /// The View drop-down is shown only if at least one item was added.
        /// </summary>
        private void InitializeFilters()
        {
            mListView.Filters.Add(new OnlyVisibleSettingElementsFilter());
            OnInitializeFilters(mListView.Filters);

            foreach (IFilter filter in mListView.Filters)
            {
                if (filter.Configurable)
                {
                    ToolStripMenuItem item = new ToolStripMenuItem(filter.Name);
                    item.CheckOnClick = true;
                    item.Checked = filter.Enabled;
                    item.CheckedChanged += OnFilterCheckedChanged;
                    item.Tag = filter;
                    this.mTSDDBView.DropDownItems.Add(item);
                }
            }

            mTSDDBView.Visible = mTSDDBView.DropDownItems.Count > 0;
        }

        /// <summary>
        /// Binds the Print and Compare buttons as invokers of shared commands looked up by name.
        /// The buttons' click behaviour therefore comes from those commands, not from handlers in
        /// this class.
        /// </summary>
        private void InitializeCommands()
        {
            Command cmd;

            cmd = CommandManager.GetCommand("DocumentPrint");
            cmd.InvokerAdd(this.mTSBPrint);

            cmd = CommandManager.GetCommand("CompareSettingsFiles");
            cmd.InvokerAdd(this.mTSBCompare);
        }

        /// <summary>
        /// Print runs through a shared command. The button's MouseDown activates this document
        /// first, and mouse down comes before the button's click.
        /// </summary>
        private void OnTSBPrintMouseDown(object sender, MouseEventArgs e)
        {
            Activate();
        }
        #endregion
        #region Private Methods

        /// <summary>
        /// Cancels the close if CheckModification says the user backed out of the prompt. Only when
        /// the close goes ahead are the selection cleared and the presenter told to close.
        /// base.OnFormClosing runs in finally, so it sees the final Cancel value even if a step
        /// throws.
        /// </summary>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            try
            {
                if (!CheckModification())
                {
                    e.Cancel = true;
                }

                if (!e.Cancel)
                {
                    mListView.Select();
                    mListView.SelectedIndices.Clear();
                    mPresenter.OnClose();
                }
            }
            finally
            {
                base.OnFormClosing(e);
            }
    	}

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
        }

        /// <summary>
        /// Each activation, like each focus entry below, asks the presenter to select the related
        /// element.
        /// </summary>
        protected override void OnActivated(EventArgs e)
        {
            base.OnActivated(e);
            mPresenter.SelectRelatedElement();
        }

        protected override void OnEnter(System.EventArgs e)
        {
            base.OnEnter(e);
            mPresenter.SelectRelatedElement();
        }

        /// <summary>
        /// Called by the base document when modified flags are to be cleared. RemoveAllModifyFlags
        /// also refreshes the view.
        /// </summary>
        protected override void OnCleanModifyFlag()
        {
            RemoveAllModifyFlags();
        }

        protected bool ValidateSettings()
        {
            bool isValid = true;
            bool valid = false;
            byte[] bytes = new byte[4];
            string clientName = string.Empty;

            IPAddress master = new IPAddress(bytes);
            IPAddress slave = new IPAddress(bytes);
            IPAddress client = new IPAddress(bytes);

            // Only IPADDRESS settings whose parent is visible are checked. The walk follows the
            // comparer's order, so if several groups hold an IP Address or a Subnet Mask, the last
            // one visited decides the pair check after the loop.
            foreach (var item in mItemsDictionary)
            {
                ISetting setting = item.Key as ISetting;

                if (setting != null)
                {
                    if ((setting.Type == ISetting.tagDataType.IPADDRESS) &&
                        (null != setting.Parent) && setting.Parent.Visible == true)
                    {
                        // slave keeps the parsed IP Address and master keeps the parsed Subnet
                        // Mask, both for the pair check after the loop.
                        if (setting.Name.Equals(TEXT_IP_ADDRESS))
                        {
                            try
                            {
                                slave = IPAddress.Parse(setting.Value);
                            }
                            catch (ArgumentNullException)
                            {
                            }
                            catch (FormatException)
                            {
                            }
                        }
                        else if (setting.Name.Equals(TEXT_SUBNET_MASK))
                        {
                            try
                            {
                                master = IPAddress.Parse(setting.Value);
                            }
                            catch (ArgumentNullException)
                            {
                            }
                            catch (FormatException)
                            {
                            }
                        }

                        // Every IP setting, whatever its name, is checked against its own MinValue
                        // as the expected network and its StepSize as the mask.
                        IPAddress ip = new IPAddress(bytes);
                        IPAddress mVal = new IPAddress(bytes);
                        IPAddress maskVal = new IPAddress(bytes);

                        try
                        {
                            ip = IPAddress.Parse(setting.Value);
                        }
                        catch (ArgumentNullException)
                        {
                        }
                        catch (FormatException)
                        {
                        }

                        try
                        {
                            mVal = IPAddress.Parse(setting.MinValue);
                        }
                        catch (ArgumentNullException)
                        {
                        }
                        catch (FormatException)
                        {
                        }

                        try
                        {
                            maskVal = IPAddress.Parse(setting.StepSize);
                        }
                        catch (ArgumentNullException)
                        {
                        }
                        catch (FormatException)
                        {
                        }

                        byte[] tmp = ip.GetAddressBytes();
                        byte[] tmpM = mVal.GetAddressBytes();
                        byte[] tmpMask = maskVal.GetAddressBytes();
                        for (int i = 0; i < tmpMask.Length; i++)
                        {
                            if ((tmp[i] & tmpMask[i]) != (tmpM[i] & tmpMask[i]))
                            {
                                isValid = false;
                                break;
                            }
                        }
                        // Stops at the first setting that fails and names its parent group in the
                        // error.
                        if (isValid == false)
                        {
                            string settingsName = setting.Parent.Name;
                            string title2 = LanguageResources.GetString("Error");
                            string message2 = string.Format(LanguageResources.GetString("TheClientIpAddressInClientConfigurationDoesNotMatchTheIpAddressAndSubnetMask"), settingsName);
                            StudioMessageBox.Show(this, message2, title2, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return valid;
                        }

                        // Records the group of any Client IP Address that is set, for the third
                        // case after the loop.
                        if (setting.Name.Equals(TEXT_CLIENT_IP_ADDRESS) &&
                            (false == ip.Equals(client)))
                        {
                            clientName = setting.Parent.Name;
                        }
                    }
                }
            }
            // Pair rules after the loop: an unset IP Address with a set Subnet Mask fails; a set
            // IP Address with an unset mask fails; both unset while some client address is set
            // fails; every other case passes. The first two messages name the two settings in
            // opposite order.
            string msg = string.Empty;
            if (slave.Equals(client) && !master.Equals(client))
            {
                msg = string.Format("{0}. {1}.",
                    string.Format(LanguageResources.GetString("DnpIpAddressOrSubnetMaskDoesNotMatch"), TEXT_IP_ADDRESS,
                        TEXT_SUBNET_MASK), LanguageResources.GetString("TheSettingsCannotBeSavedOrSent"));
            }
            else if (!slave.Equals(client) && master.Equals(client))
            {
                msg = string.Format("{0}. {1}.",
                    string.Format(LanguageResources.GetString("DnpIpAddressOrSubnetMaskDoesNotMatch"), TEXT_SUBNET_MASK,
                        TEXT_IP_ADDRESS), LanguageResources.GetString("TheSettingsCannotBeSavedOrSent"));
            }
            else if (!string.IsNullOrEmpty(clientName) && slave.Equals(client) && master.Equals(client))
            {
                msg = string.Format(LanguageResources.GetString("TheClientIpAddressInClientConfigurationDoesNotMatchTheIpAddressAndSubnetMask"), clientName);
            }
            else
            {
                valid = true;
            }
            if (valid == false)
            {
                string title = LanguageResources.GetString("Error");
                StudioMessageBox.Show(this, msg, title, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return valid;
        }
        #endregion
        #region IDocumentDMFView Members

        /// <summary>
        /// Turns off the unsaved-changes prompt for the rest of this document's life. Nothing in
        /// this class turns it back on.
        /// </summary>
        public void StopCheckingModification()
        {
            mIsStopedCheckingModification = true;
        }

        /// <summary>
        /// Returns whether the caller may discard the current in-memory state. It returns true
        /// without a prompt when checking is stopped or nothing is modified. Otherwise it activates
        /// the document so the prompt belongs to the visible one, and the question depends on the
        /// kind of file.
        /// </summary>
        public bool CheckModification()
        {
            bool answer = true;

            if (mIsStopedCheckingModification)
            {
                return true;
            }

            if (!this.IsModified)
            {
                return true;
            }

            Activate();

            // External files get an OK/Cancel confirmation with Cancel as the default button. No
            // save is offered on this path.
            if (mPresenter.IsExternalFile)
            {
                DialogResult result = StudioMessageBox.Show(string.Format("{0} {1}. {2}", FileProxy.Name,
                    LanguageResources.GetString("WasModified"), LanguageResources.GetString("DoYouRealyWantCloseIt")),
                LanguageResources.GetString("Warning"), MessageBoxButtons.OKCancel,
                MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);
                if (result != DialogResult.OK)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            else
            {
                // A read-only file cannot be saved, so the user can only choose between losing the
                // changes and keeping the document open.
                if (FileProxy.FileIsReadOnly == true)
                {
                    DialogResult result = StudioMessageBox.Show(string.Format("{0}\n{1}\n{2}",
                    LanguageResources.GetString("TheFollowingFileIsReadOnly"), this.FileProxy.Path,
                    LanguageResources.GetString("ChangesWillBeLostWouldYouLikeToContinue")),
                    LanguageResources.GetString("Warning"), MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2);
                    answer = (result == DialogResult.OK);

                    return answer;
                }
                else
                {
                    // Writable files get Yes/No/Cancel with Cancel as the default. Yes copies the
                    // header text to the presenter and saves; No discards the changes; Cancel
                    // returns false.
                    DialogResult result = StudioMessageBox.Show(string.Format("{0}: {1}?", LanguageResources.GetString("SaveChanges"),
                        FileProxy.Name), LanguageResources.GetString("Warning"), MessageBoxButtons.YesNoCancel,
                        MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3);
                    switch (result)
                    {
                        case DialogResult.Yes:
                            answer = true;
                            mPresenter.Header = mTextBoxHeader.Text;
                            mPresenter.SaveData();

                            // Pumps messages until the presenter stops working, so the caller
                            // continues only after the save has finished. Other UI events can run
                            // re-entrantly during this wait.
                            while (mPresenter.IsWorking)
                                Application.DoEvents();
                            break;

                        case DialogResult.No:
                            answer = true;
                            break;

                        case DialogResult.Cancel:
                            answer = false;
                            break;
                    }

                    return answer;
                }
            }
        }

        /// <summary>
        /// Returns false in every case.
        /// </summary>
        public bool SaveModifications()
        {
            return false;
        }

        /// <summary>
        /// Asks the presenter to load again, then clears the modified flag. Any unsaved-changes
        /// prompt therefore has to come first, as it does in OnReload.
        /// </summary>
        public void ReloadData()
        {
            if (mPresenter != null)
            {
                mPresenter.LoadData();
            }
            this.IsModified = false;
        }

        /// <summary>
        /// Full load sequence: give the proxy to the presenter, rebuild the print document and the
        /// Save button state, let the presenter run OnLoad, then reload the data and clear the
        /// modified flag.
        /// </summary>
        public void LoadData(IFileProxy proxy)
        {
            mPresenter.FileProxy = proxy;
            OnSetFileProxy(proxy);
            mPresenter.OnLoad();
            ReloadData();
        }

        /// <summary>
        /// Overridable formatting hooks. The base versions only turn null or empty text into an
        /// empty string.
        /// </summary>
        protected virtual string FormatName(string settName)
        {
            if (string.IsNullOrEmpty(settName))
                return string.Empty;

            return settName;
        }

        protected virtual string FormatValue(ISetting settings)
        {
            if (string.IsNullOrEmpty(settings.ValuePresentation))
                return String.Empty;

            return settings.ValuePresentation;
        }

        /// <summary>
        /// Two-digit uppercase hex of Column followed by Row; for example Column 10 and Row 3 give
        /// 0A03. EditDisabled shows it in its tooltip.
        /// </summary>
        protected virtual string FormatCellAddress(ISetting element)
        {
            return string.Format("{0:X2}{1:X2}", element.Column, element.Row);
        }

        protected virtual string FormatGroupAddress(ASettingsGroup group)
        {
            return string.Empty;
        }

        protected virtual string FormatDescription(ISettingElement element)
        {
            if (!string.IsNullOrEmpty(element.Description))
                return element.Description;

            return string.Empty;
        }

        /// <summary>
        /// Builds a group node with image 3 when collapsed and 4 when expanded, an empty value cell
        /// and the group description in the note column. Applicability comes from the view's
        /// filters at creation time, and UpdateView evaluates it again later. Tag takes the
        /// pre-incremented counter, so the first node that ShowData creates gets 1.
        /// </summary>
        private TreeListNode CreateListViewEntry(ref long id, ASettingsGroup group)
        {
            bool applicable = mListView.IsApplicable(group);

            TreeListNode tlvi = new TreeListNode(FormatName(group.Name),
                                                     3,
                                                     4,
                                                     !applicable)
            {
                TreeListView = mListView,
                SubItems = { string.Empty, FormatDescription(group) },
                DataObject = group
            };

            tlvi.Tag = ++id;
            return tlvi;
        }

        /// <summary>
        /// Builds a setting node: black with image 0 when enabled, gray with image 1 when disabled.
        /// Column 1 holds the formatted value and column 2 the description. ShowCell turns it red
        /// afterwards if the setting is already modified.
        /// </summary>
        private TreeListNode CreateListViewEntry(ref long id, ISetting element)
        {
            bool applicable = mListView.IsApplicable(element);

            TreeListNode treeListViewItem = new TreeListNode(FormatName(element.Name), element.Enabled ? 0 : 1, !applicable)
            {
                TreeListView = mListView,
                SubItems = { FormatValue(element)}
            };
            treeListViewItem.SubItems.Add(String.IsNullOrEmpty(element.Description) ? String.Empty : element.Description);

            treeListViewItem.DataObject = element;
            treeListViewItem.ForeColor = (element.Enabled) ? Color.Black : Color.Gray;

            treeListViewItem.Tag = ++id;

            return treeListViewItem;
        }

        /// <summary>
        /// Adds a group node and recurses depth first into its children, so ids follow tree order.
        /// Example: group A holding setting x, followed by group B, gives A 1, x 2 and B 3. A
        /// top-level group (null parent) goes to the root in bold; a nested one goes under its
        /// parent.
        /// </summary>
        private void ShowGroup(ref long id, TreeListNode parent, ASettingsGroup group)
        {
            TreeListNode item = CreateListViewEntry(ref id, group);
            mItemsDictionary.Add(group, item);

            if (parent == null)
            {
                item.Font = mBoldFont;
                mListView.Nodes.Add(item);
            }
            else
            {
                parent.Nodes.Add(item);
            }

            for (int i = 0; i < group.Count; i++)
            {
                // The IsGroup flag alone chooses between recursing into a subgroup and adding a
                // setting.
                ISettingElement el = group.GetChild(i);

                if (el.IsGroup)
                {
                    ShowGroup(ref id, item, el as ASettingsGroup);
                }
                else
                {
                    ShowCell(ref id, item, el as ISetting);
                }
            }
        }

        /// <summary>
        /// A null setting is skipped. A setting goes into mItemsDictionary even without a parent
        /// node, but it is placed in the tree only under a parent. An already modified setting
        /// turns itself and every ancestor red, so the change stays visible inside collapsed
        /// groups.
        /// </summary>
        private void ShowCell(ref long id, TreeListNode parent, ISetting setting)
        {
            if (setting != null)
            {
                TreeListNode item = CreateListViewEntry(ref id, setting);
                mItemsDictionary.Add(setting, item);

                if (parent != null)
                {
                    parent.Nodes.Add(item);

                    if (setting.IsModified)
                    {
                        item.ForeColor = Color.Red;

                        while (parent != null)
                        {
                            parent.ForeColor = Color.Red;
                            parent = parent.Parent;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Hiding the header also collapses and disables the split container's top panel, so the
        /// tree takes the whole area.
        /// </summary>
        private void ShowHeader(bool show)
        {
            mTextBoxHeader.Visible = show;
            mSplitContainer.Panel1Collapsed = !show;
            mSplitContainer.Panel1.Enabled = show;
        }

        /// <summary>
        /// While the presenter is idle, the panel's Cancel closes the document. While it works,
        /// Cancel requests an abort and changes the label to show that.
        /// </summary>
        private void OnProgressCancel(object sender, EventArgs e)
        {
            if (!mPresenter.IsWorking)
            {
                Close();
            }
            else
            {
                mPresenter.CancelWork();
                SetProgressMessage(LanguageResources.GetString("Aborting") + "...");
            }
        }

        /// <summary>
        /// Marks the document modified when the header text differs from the presenter's stored
        /// header, with null and empty counted as equal. It never clears the flag, so typing a
        /// change and then undoing it still leaves the document modified.
        /// </summary>
        private void OnHeaderDescriptionChanged(object sender, System.EventArgs e)
        {
            if (string.IsNullOrEmpty(mPresenter.Header))
            {
                if (!string.IsNullOrEmpty(mTextBoxHeader.Text))
                    this.IsModified = true;
            }
            else if (!mPresenter.Header.Equals(mTextBoxHeader.Text))
            {
                this.IsModified = true;
            }
        }

        #endregion

        #region Control's events

        /// <summary>
        /// Ignores senders that are not filter menu items. Otherwise it applies the check state to
        /// the filter, saves it with Tools.SaveDNPFilterInSettings, and calls UpdateView so node
        /// visibility follows the new filter set.
        /// </summary>
        private void OnFilterCheckedChanged(object sender, EventArgs e)
        {
            ToolStripMenuItem item = sender as ToolStripMenuItem;

            if (item == null)
            {
                return;
            }

            IFilter filter = item.Tag as IFilter;

            if (filter == null)
            {
                return;
            }

            filter.Enabled = item.Checked;
            Tools.SaveDNPFilterInSettings(filter);
            UpdateView();

        }

        /// <summary>
        /// Reloads only if CheckModification allows the current edits to be dropped, because
        /// ReloadData clears the modified flag.
        /// </summary>
        private void OnReload(object sender, EventArgs e)
        {
            if (CheckModification())
            {
                ReloadData();
            }
        }

        /// <summary>
        /// Order of steps: a read-only file is refused with a warning before any validation, then
        /// ValidateSettings must pass, then the header text goes to the presenter before SaveData
        /// so it is saved with the data. The hourglass turned on here is turned off in ShowData and
        /// SetViewStateLT.
        /// </summary>
        private void OnSave(object sender, EventArgs e)
        {
            if (this.FileProxy.FileIsReadOnly == true)
            {
                StudioMessageBox.Show(String.Format("{0}\n{1}\n{2}", LanguageResources.GetString("TheFollowingFileIsReadOnly"),
                this.FileProxy.Path, LanguageResources.GetString("ChangesCanNotBeSaved")), LanguageResources.GetString("Warning"),
                MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            if (!ValidateSettings())
            {
                return;
            }

            mPresenter.Header = mTextBoxHeader.Text;
            EnableHourglass(true);
            mPresenter.SaveData();
        }

        /// <summary>
        /// External files go to OnSaveAsExternal, which runs ValidateSettings again. Otherwise the
        /// new file must go into the DataFileFolder above the current file, and the presenter's
        /// DataFacade must hold a proxy for that folder; if not, an error box is shown and nothing
        /// is saved.
        /// </summary>
        private void OnSaveAs(object sender, EventArgs e)
        {
            if (!ValidateSettings())
            {
                return;
            }
            if (mPresenter.IsExternalFile)
            {
                OnSaveAsExternal(sender, e);
                return;
            }
                            
            // Onli one file Folder can cointains a single file so if we find
            // that parent we know in wich folder save file
            DataFileFolder parent = FileProxy.Data.GetFirstParentByType<DataFileFolder>();

            if (parent == null || !mPresenter.DataFacade.Proxies.Contains(parent))
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    LanguageResources.GetString("CannotSaveDocumentAtThisTime"), LanguageResources.GetString("Error"),
                    MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            IFileFolderProxy folderProxy = mPresenter.DataFacade.Proxies[parent] as IFileFolderProxy;
            // The folder proxy suggests the name, and that name's extension, lower-cased, is added
            // to whatever name the user types.
            string filename = folderProxy.GetNextFileName();
            string extension = Path.GetExtension(filename).ToLower();
            FileMaintainDialog dlg = new FileMaintainDialog(LanguageResources.GetString("SaveAs"), LanguageResources.GetString("SaveFileWithANewName"),
            folderProxy.Path, true);

            dlg.ElementName = Path.GetFileName(filename);
            dlg.ElementDescription = string.Format(LanguageResources.GetString("OriginalDocument"), FileProxy.Name);

            // Repeats while the user confirms. A name without the extension gets it appended, so
            // relay becomes relay plus that extension. If a sibling data element has the same name
            // ignoring case, or the file exists on disk, the dialog reopens with no message. The
            // first free name is saved and ends the loop; Cancel ends it without saving.
            while (dlg.ShowDialog() == DialogResult.OK)
            {
                if (!Path.GetExtension(dlg.ElementName).Equals(extension, StringComparison.InvariantCultureIgnoreCase))
                {
                    dlg.ElementName += extension;
                }
                bool fileAlreadyExists = false;
                StudioDataModel.IElement fileParent = FileProxy.Data.Parent;
                if (fileParent != null)
                {
                    foreach (StudioDataModel.IElement element in fileParent.Elements)
                    {
                        if (element.Name.Equals(dlg.ElementName, StringComparison.OrdinalIgnoreCase))
                        {
                            fileAlreadyExists = true;
                            break;
                        }
                    }
                }
                if (File.Exists(Path.Combine(folderProxy.Path, dlg.ElementName)))
                    fileAlreadyExists = true;
                if (!fileAlreadyExists)
                {
                    mPresenter.Header = mTextBoxHeader.Text;
                    EnableHourglass(true);
                    // After saving under the new name, the title, the modified mark and the print
                    // document are rebuilt for the renamed proxy.
                    mPresenter.SaveData(dlg.ElementName, dlg.ElementDescription);
                    SetupDocumentTitle(FileProxy);
                    MarkAsModified(false);
                    string model = string.Empty;
                    DataDevice device = this.FileProxy.Data.GetFirstParentByType<DataDevice>();
                    if (device != null)
                        model = device.Model;
                    this.PrintDocument = CreateNewPrintDocument(FileProxy, this);
                    break;
                }
            }
        }

        /// <summary>
        /// Lets the user pick any path for an external file, with the dialog filtered to the
        /// current extension and its overwrite prompt on. On success the proxy's external path
        /// points at the new file and the proxy stops being temporary. On any exception the old
        /// path is restored, the error is logged, and it is shown as a final message on the
        /// progress panel.
        /// </summary>
        private void OnSaveAsExternal(object sender, EventArgs e)
        {
            if (!ValidateSettings())
            {
                return;
            }
            IExternalFileProxy extProxy = FileProxy as IExternalFileProxy;
            string extension = Path.GetExtension(mPresenter.FileProxy.Path).ToLower();
            string currentFile = FileProxy.Path;
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                dlg.Filter = string.Format("{0} (*{1})|*{1}", LanguageResources.GetString("SettingFiles"), extension);
                dlg.FilterIndex = 1;
                dlg.OverwritePrompt = true;
                dlg.RestoreDirectory = true;

                if (dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    try
                    {
                        mPresenter.Header = mTextBoxHeader.Text;
                        EnableHourglass(true);
                        mPresenter.SaveData(Path.GetDirectoryName(dlg.FileName), Path.GetFileName(dlg.FileName),
                            FileProxy.Description, false);

                        if (extProxy != null)
                        {
                            extProxy.ExternalPath = dlg.FileName;
                            extProxy.IsTemporary = false;
                        }

                        // Renaming the data element makes SetupDocumentTitle show the new file
                        // name.
                        FileProxy.TypedData.Name = Path.GetFileName(dlg.FileName);
                        SetupDocumentTitle(FileProxy);
                        MarkAsModified(false);
                    }
                    catch (Exception exception)
                    {
                        if (extProxy != null)
                        {
                            extProxy.ExternalPath = currentFile;
                        }

                        string exMsg = string.Format("{0} : {1}", LanguageResources.GetString("CannotWriteFile"), exception.Message);
                        EventLogger.Instance.WriteException(exMsg, exception);
                        SetViewState(false, exMsg, true);
                    }
                }
            }
        }

        private void OnSend(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Runs on every keystroke in the search box. It only resets the search state; the search
        /// itself waits for Enter in OnSearchNext.
        /// </summary>
        private void OnSearch(object sender, EventArgs e)
        {
            mSearchStartPosition = -1;
            mSearchResults = null;
            mSearachText = mTSTBoxSearch.Text.ToLower();
        }

        /// <summary>
        /// Enter runs the search for the current text or, once results exist, moves to the next
        /// hit. Other keys are ignored.
        /// </summary>
        private void OnSearchNext(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                if (mSearchResults == null)
                {
                    DoSearch();
                }
                else
                {
                    SelectNextResult();
                }
            }
        }

        private void OnHeaderVisibilityChange(object sender, EventArgs e)
        {
            ShowHeader(mTSBShowHeader.Checked);
        }

        private void OnRefresh(object sender, EventArgs e)
        {
            UpdateView();
        }

        /// <summary>
        /// Copies only when something is selected, showing a wait cursor during the copy and
        /// restoring the previous cursor afterwards.
        /// </summary>
        private void OnCopy(object sender, EventArgs e)
        {
            if (mListView.SelectedIndices.Count > 0)
            {
                Cursor temp = Cursor.Current;
                Cursor.Current = Cursors.WaitCursor;
                mListView.CopySelectionToClipborad();
                Cursor.Current = temp;
            }
        }

        /// <summary>
        /// Moves through the hits in a cycle: with three hits, successive calls select 0, 1, 2 and
        /// then 0 again. The hit is scrolled into view and becomes the only selected node.
        /// </summary>
        private void SelectNextResult()
        {
            if (mSearchResults == null || mSearchResults.Length == 0)
            {
                return;
            }

            mSearchStartPosition = (mSearchStartPosition + 1) % mSearchResults.Length;
            TreeListNode tlvi = mSearchResults[mSearchStartPosition];
            tlvi.MakeSureIsVisible();
            mListView.SelectedItems.Clear();
            tlvi.Selected = true;
        }

        /// <summary>
        /// Collects nodes that are not hidden and have no hidden ancestor, and where any cell
        /// (name, value or note) contains the lower-cased text. Each hit is inserted at the front,
        /// so the array is in reverse mItemsDictionary order, and the first Enter selects the last
        /// match in that order.
        /// </summary>
        private void DoSearch()
        {
            if (string.IsNullOrEmpty(mSearachText))
            {
                return;
            }

            List<TreeListNode> results = new List<TreeListNode>();

            foreach (TreeListNode tlvi in mItemsDictionary.Values)
            {
                if (tlvi.Hidden)
                {
                    continue;
                }

                bool visible = true;

                for (TreeListNode tmp = tlvi.Parent; tmp != null; tmp = tmp.Parent)
                {
                    if (tmp.Hidden)
                    {
                        visible = false;
                        break;
                    }
                }

                if (!visible)
                {
                    continue;
                }

                foreach (ListViewItem.ListViewSubItem item in tlvi.SubItems)
                {
                    if (item.Text.ToLower().Contains(mSearachText))
                    {
                        results.Insert(0, tlvi);
                        break;
                    }
                }
            }

            mSearchResults = results.ToArray();
            SelectNextResult();
        }

        /// <summary>
        /// Only a left double-click on a node edits it; the node is found by hit-testing the click
        /// point.
        /// </summary>
        private void mListView_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            TreeListNode itm = this.mListView.GetItemAt(e.X, e.Y);
            if (e.Button == MouseButtons.Left && itm != null)
            {
                TreeListNode tlvi = itm;
                EditSelectedItem(tlvi, this.GetIpAddressListForValidation(tlvi.Text));
            }
        }

        private Dictionary<string, string> GetIpAddressListForValidation(string nodeName)
        {
            string settingName = string.Empty;
            if (nodeName != null && nodeName.Equals(TEXT_CLIENT_IP_ADDRESS))
            {
                settingName = TEXT_IP_ADDRESS;
            }
            else
            {
                settingName = TEXT_CLIENT_IP_ADDRESS;
            }

            Dictionary<string, string> dataDictionary = new Dictionary<string, string>();
            foreach (KeyValuePair<ISettingElement, TreeListNode> item in this.mItemsDictionary)
            {
                ISetting setting = item.Key as ISetting;

                if (setting != null)
                {
                    if ((setting.Type.Equals(ISetting.tagDataType.IPADDRESS)) && (setting.Name.Equals(settingName)))
                    {
                        if ((setting.Value != null) && (!setting.Value.Equals("0.0.0.0")))
                        {
                            if (!dataDictionary.ContainsKey(setting.Parent.Name))
                            {
                                dataDictionary.Add(setting.Parent.Name, setting.Value);
                            }
                        }
                    }
                }
            }

            return dataDictionary;
        }
        /// <summary>
        /// Enter on a selected row edits the first selected node, the same way a double-click does.
        /// </summary>
        private void mListView_KeyDown(object sender, KeyEventArgs e)
        {
            if ((e.KeyCode == Keys.Return) && (mListView.SelectedItems.Count > 0))
            {
                TreeListNode tlvi = mListView.SelectedItems[0] as TreeListNode;
                EditSelectedItem(tlvi, this.GetIpAddressListForValidation(tlvi.Text));
            }
        }

        /// <summary>
        /// Releasing the right button opens the element menu at the mouse position; its Opening
        /// handler refreshes the items first.
        /// </summary>
        private void mListView_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                mContextMenu.Show(this.mListView, e.Location);
            }
        }

        /// <summary>
        /// Copy is enabled only while something is selected.
        /// </summary>
        private void mListView_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            bool selcted = mListView.SelectedItems.Count > 0;
            this.mTSBCopy.Enabled = selcted;
        }

        private void mListView_MouseClick(object sender, MouseEventArgs e)
        {
            OnTLVMouseClick(sender, e);
        }

        private void mListView_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            OnTLVItemSelectionChanged(sender, e);
        }

        /// <summary>
        /// Overridable hook for mouse clicks on the tree; it is empty here.
        /// </summary>
        protected virtual void OnTLVMouseClick(object sender, MouseEventArgs e)
        {

        }
        /// <summary>
        /// An override that does not call this base version leaves the menu flag unset, so the
        /// context menu keeps its previous items after the selection changes.
        /// </summary>
        protected virtual void OnTLVItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            mRebuildContextMenu = true;
        }

        #endregion

        /// <summary>
        /// Clears the modified state of every element in mItemsDictionary, sets every node black,
        /// and resets any flag icon (index 5 or 6) to the blank image 0, all inside
        /// BeginUpdate/EndUpdate. UpdateView then refreshes the title, the modified mark and filter
        /// visibility.
        /// </summary>
        public void RemoveAllModifyFlags()
        {
            mListView.BeginUpdate();

            foreach (KeyValuePair<ISettingElement, TreeListNode> item in mItemsDictionary)
            {
                item.Key.IsModified = false;
                item.Value.ForeColor = Color.Black;
                if (item.Value.ImageIndexCollapsed >= 5)
                {
                    item.Value.ImageIndexCollapsed = 0;
                }
                if (item.Value.ImageIndexExpanded >= 5)
                {
                    item.Value.ImageIndexExpanded = 0;
                }
                if (item.Value.ImageIndex >= 5)
                {
                    item.Value.ImageIndex = 0;
                }
            }

            mListView.EndUpdate();
            UpdateView();
        }

        /// <summary>
        /// Can be called off the UI thread. There it calls itself again through Invoke and waits
        /// until the UI thread has run it.
        /// </summary>
        public void UpdateView()
        {
            // Ensure refresh of view is called by the right thread
            if (this.InvokeRequired)
            {
                this.Invoke(new MethodInvoker(this.UpdateView));
            }
            else
            {
                SetupDocumentTitle(FileProxy);
                MarkAsModified(this.IsModified);
                mListView.BeginUpdate();

                // For each setting, passes the text currently in the value column as the old
                // value. A setting whose presentation has changed since its node was drawn is
                // flagged red and its cell updated; unchanged settings are left as they are. Each
                // node's Hidden is then reset from the current filters.
                foreach (KeyValuePair<ISettingElement, TreeListNode> item in mItemsDictionary)
                {
                    ISetting setting = item.Key as ISetting;
                    if (setting != null)
                    {
                        IndicateValueChanges(setting, item.Value.SubItems[1].Text, item.Value);
                    }

                    bool hidden = !mListView.IsApplicable(item.Key);

                    item.Value.Hidden = hidden;
                }

                mListView.EndUpdate();
            }
        }

        /// <summary>
        /// Rebuilt by OnSetFileProxy and after Save As; derived classes can replace it through the
        /// protected setter.
        /// </summary>
        public PrintDocument PrintDocument
        {
            get { return this.mPrintDocument; }
            protected set { this.mPrintDocument = value; }
        }

        public void ShowCustomPrintDialog()
        {

        }

        public void ShowCustomPrintPreviewDialog()
        {

        }

        public void ShowCustomPageSetupDialog()
        {

        }

        public bool CustomPrintEnable
        {
            get { return false; }
        }

        public bool DataSelected
        {
            get { return mListView.SelectedItems.Count > 0; }
        }

        /// <summary>
        /// The modified state is stored in the presenter and only forwarded here, so the view and
        /// the presenter always report the same value.
        /// </summary>
        public bool IsModified
        {
            get { return mPresenter.IsModified; }
            set { mPresenter.IsModified = value; }
        }
        /// <summary>
        /// Reads every visible label from the resource manager. Some items are set twice and the
        /// later value stays: column 2 ends up with UserNote rather than Description, and the Send
        /// tooltip with SendSettingsToDevice. Filter menu items are translated with each filter's
        /// Name as the key, which requires every View drop-down item to carry an IFilter in its
        /// Tag.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            mListView.Columns[0].Text = rm.GetString("Name");
            mListView.Columns[1].Text = rm.GetString("Value");
            mListView.Columns[2].Text = rm.GetString("Description");
            progressPanel.Label = rm.GetString("Loading");
            mTSBExpandAll.ToolTipText = rm.GetString("ExpandAll");
            mTSBCollapseAll.ToolTipText = rm.GetString("CollapseAll");
            mTSBReload.Text = rm.GetString("Reload");
            mTSBReload.ToolTipText = rm.GetString("ReloadData");
            mTSBRefreshView.ToolTipText = rm.GetString("Refresh");
            mTSBSave.Text = rm.GetString("Save");
            mTSBSave.ToolTipText = rm.GetString("SaveData");
            mTSBSend.Text = rm.GetString("Send");
            mTSBSend.ToolTipText = rm.GetString("SendDataToDevice");
            mToolStripCmd.Text = rm.GetString("SettingsCommands");

            mTSBPrint.Text = rm.GetString("Print");
            mTSBCompare.Text = rm.GetString("Compare");
            mTSBSave.Text = rm.GetString("Save");
            mTSBSaveAs.Text = rm.GetString("SaveAs");
            mTSBSend.Text = rm.GetString("Send");
            mTSBSend.ToolTipText = rm.GetString("SendSettingsToDevice");
            mTSBCopy.Text = rm.GetString("Copy");
            mTSBCopy.ToolTipText = rm.GetString("CopyTheSelectionToTheClipboard");
            mTSBShowHeader.Text = rm.GetString("FileComments");
            mTSBShowHeader.ToolTipText = rm.GetString("ShowOrHideFileComments");

            Text = rm.GetString("Settings");
            mListView.Columns[0].Text = rm.GetString("Name");
            mListView.Columns[1].Text = rm.GetString("Value");
            mListView.Columns[2].Text = rm.GetString("UserNote");

            mElementTSIEditValue.Text = rm.GetString("Edit");
            mElementTSICollapse.Text = rm.GetString("Collapse");
            mElementTSIExpand.Text = rm.GetString("Expand");
            mElementTSISend.Text = rm.GetString("SendDataToDevice");
            mElementTSIExtract.Text = rm.GetString("ExtractSettingsFromDevice");
            mElementTSIExpandAll.Text = rm.GetString("ExpandAll");
            mElementTSICollapseAll.Text = rm.GetString("CollapseAll");
            mElementTSICopy.Text = rm.GetString("CopyToClipboard");
            mElementTSIEditDescription.Text = rm.GetString("ChangeUserNote");

            mTSDDBView.Text = rm.GetString("View");
            mTSDDBView.ToolTipText = rm.GetString("ViewFilters");
            foreach (ToolStripItem item in mTSDDBView.DropDownItems)
            {
                item.Text = rm.GetString(((IFilter)item.Tag).Name);
            }

            mTSTBoxSearch.ToolTipText = rm.GetString("Search");
            toolStripLabel1.Text = rm.GetString("Search") + ":";
        }

        #region IDocumentView Members
        /// <summary>
        /// Rebuilds the whole tree from the settings collection. A null collection puts the error
        /// text on the progress panel and returns without touching the tree. Otherwise the index
        /// and the list are cleared and top-level groups are added recursively; top-level settings
        /// outside a group are not shown. An exception is logged and the method still sorts, sizes
        /// the last column and calls EndUpdate.
        /// </summary>
        public void ShowData(string header, ISettingsCollection settings)
        {
            SetProgressMessage(string.Format("{0}...", LanguageResources.GetString("ProcessingData")));

            if (settings == null)
            {
                SetProgressMessage(LanguageResources.GetString("Error"));
                return;
            }

            mItemsDictionary.Clear();

            mListView.BeginUpdate();
            mListView.Items.Clear();

            // Running node id shared by reference across the recursive ShowGroup and ShowCell
            // calls.
            long id = 0;

            try
            {
                mTextBoxHeader.Text = header;

                for (int i = 0; i < settings.Count; i++)
                {
                    ISettingElement child = settings.GetChild(i);

                    if (child.IsGroup)
                    {
                        ShowGroup(ref id, null, child as ASettingsGroup);
                    }
                }
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }

            mListView.ListViewItemSorter = new TreeListViewSorter();
            mListView.Columns[mListView.Columns.Count - 1].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
            mListView.EndUpdate();
            EnableHourglass(false);
        }
        #endregion

        /// <summary>
        /// Decides which nodes go into a print list. The base version adds nothing, so without an
        /// override GetDataForPrint returns an empty list.
        /// </summary>
        protected virtual void AddSelectedItemForPrinting(List<TreeListNode> list, TreeListNode node, bool asHead)
        {
        }

        /// <summary>
        /// Offers each element whose Visible is set, in mItemsDictionary order, with asHead true.
        /// </summary>
        private ICollection<TreeListNode> GetData()
        {
            List<TreeListNode> toPrintList = new List<TreeListNode>();

            foreach (var item in mItemsDictionary)
            {
                if (item.Key.Visible)
                    AddSelectedItemForPrinting(toPrintList, item.Value, true);
            }

            return toPrintList;
        }

        /// <summary>
        /// First adds every ancestor of the selected nodes to the selection, so the loop then
        /// offers those parent nodes too, with asHead false. This changes the selection the user
        /// sees.
        /// </summary>
        private ICollection<TreeListNode> GetDataSelected()
        {
            List<TreeListNode> toPrintList = new List<TreeListNode>();

            PrepareDataForPrinting(mListView);

            foreach (TreeListNode tlvi in mListView.SelectedItems)
            {
                AddSelectedItemForPrinting(toPrintList, tlvi, false);
            }

            return toPrintList;
        }
        private void PrepareDataForPrinting(TreeListView treeListView)
        {
            foreach (TreeListNode node in treeListView.SelectedItems)
            {
                SelectParentNodeForSelectedElement(node);
            }
        }
        /// <summary>
        /// Recursive climb: selecting a setting three levels deep also selects its group, that
        /// group's parent and so on up to the root.
        /// </summary>
        private void SelectParentNodeForSelectedElement(TreeListNode selectedElement)
        {
            if (selectedElement != null && selectedElement.Parent != null)
            {
                selectedElement.Parent.Selected = true;
                SelectParentNodeForSelectedElement(selectedElement.Parent);
            }
        }
        /// <summary>
        /// True collects every visible element; false collects the selection plus its ancestors.
        /// </summary>
        public ICollection<TreeListNode> GetDataForPrint(bool all)
        {
            if (all)
                return GetData();
            else
                return GetDataSelected();
        }


        #region IPrintingComponent

        #region IStudioDocumentView Members
        /// <summary>
        /// UI-thread body of SetViewState. Enabling hides the progress panel and turns off the
        /// hourglass. Disabling shows the panel with the message, adding ... unless theEnd is set;
        /// with theEnd the bar is filled and the hourglass cleared, so a final result or error
        /// stays on screen. For example, Saving with theEnd false shows Saving.... The toolbar
        /// stays disabled while the panel shows, and Update repaints at once.
        /// </summary>
        private void SetViewStateLT(bool enable, string message, bool theEnd)
        {
            mToolStripCmd.Enabled = enable;

            if (enable)
            {
                progressPanel.Hide();
                EnableHourglass(false);
            }
            else
            {
                string step = string.Empty;

                if (!String.IsNullOrEmpty(message))
                {
                    step = theEnd ? message : message + "...";
                }

                progressPanel.Show(step);

                if (theEnd)
                {
                    progressPanel.Value = progressPanel.Maximum;
                    EnableHourglass(false);
                }
            }

            this.Update();
        }

        /// <summary>
        /// From a worker thread it passes the three arguments through the matching delegate with a
        /// synchronous Invoke; on the UI thread it calls SetViewStateLT directly.
        /// </summary>
        public void SetViewState(bool enable, string message, bool theEnd)
        {
            if (this.InvokeRequired)
            {
                object[] args = new object[] { enable, message, theEnd };
                this.Invoke(new DelegateRvoidPboolPstringPbool(SetViewStateLT), args);
                return;
            }

            SetViewStateLT(enable, message, theEnd);
        }

        /// <summary>
        /// Assigns the bar position before the maximum.
        /// </summary>
        public void SetProgress(int current, int maximum)
        {
            progressPanel.Value = current;
            progressPanel.Maximum = maximum;
        }

        public void SetProgressMessage(string message)
        {
            progressPanel.Label = message;
        }

        #endregion



        /// <summary>
        /// Delegate with the same signature as SetViewStateLT, as Control.Invoke needs.
        /// </summary>
        private delegate void DelegateRvoidPboolPstringPbool(bool param, string message, bool theEnd);
        #endregion
        #region Windows Form Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Owned objects are disposed only when disposing is true and components exists.
            // Exceptions from them and from base.Dispose are swallowed, so Dispose does not throw
            // from these calls.
            try
            {
                if (disposing)
                {
                    if (components != null)
                    {
                        components.Dispose();
                        if (mPrintDocument != null)
                            mPrintDocument.Dispose();
                        if (mListView != null)
                            mListView.Dispose();
                        if (mPresenter != null)
                            mPresenter.Dispose();
                    }
                }
            }
            catch (Exception) { }
            finally
            {
                try
                {
                    base.Dispose(disposing);
                }
                catch (Exception) { }
            }
        }

        /// <summary>
        /// Designer layout: a split container with the header box on top and the tree below, the
        /// toolbar docked above it, and the progress panel filling the form and hidden at first. It
        /// also wires the list, toolbar and search box events handled in this class.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.mListView = new TreeListView();
            this.progressPanel = new UCProgressPanel();
            this.mSmallImages = new System.Windows.Forms.ImageList(this.components);
            this.mToolStripCmd = new System.Windows.Forms.ToolStrip();
            this.mTSBExpandAll = new System.Windows.Forms.ToolStripButton();
            this.mTSBCollapseAll = new System.Windows.Forms.ToolStripButton();
            this.mTSDDBView = new System.Windows.Forms.ToolStripDropDownButton();
            this.mTSBShowHeader = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBReload = new System.Windows.Forms.ToolStripButton();
            this.mTSBRefreshView = new System.Windows.Forms.ToolStripButton();
            this.mTSBCompare = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBSave = new System.Windows.Forms.ToolStripButton();
            this.mTSBSaveAs = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBPrint = new System.Windows.Forms.ToolStripButton();
            this.mTSBCopy = new System.Windows.Forms.ToolStripButton();
            this.mTSBSend = new System.Windows.Forms.ToolStripButton();
            this.mTSTBoxSearch = new System.Windows.Forms.ToolStripTextBox();
            this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.mSplitContainer = new System.Windows.Forms.SplitContainer();
            this.mTextBoxHeader = new System.Windows.Forms.TextBox();
            this.mToolStripCmd.SuspendLayout();
            this.mSplitContainer.Panel1.SuspendLayout();
            this.mSplitContainer.Panel2.SuspendLayout();
            this.mSplitContainer.SuspendLayout();
            this.SuspendLayout();
            // 
            // mListView
            // 
            this.mListView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.mListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mListView.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mListView.FullRowSelect = true;
            this.mListView.GridLines = true;
            this.mListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.mListView.HideSelection = false;
            this.mListView.Location = new System.Drawing.Point(0, 0);
            this.mListView.Name = "mListView";
            this.mListView.OwnerDraw = true;
            this.mListView.ShowItemToolTips = true;
            this.mListView.ShowPlusMinus = true;
            this.mListView.ShowPlusMinusLines = true;
            this.mListView.Size = new System.Drawing.Size(899, 204);
            this.mListView.TabIndex = 0;
            this.mListView.UseCompatibleStateImageBehavior = false;
            this.mListView.View = System.Windows.Forms.View.Details;
            this.mListView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.mListView_MouseDoubleClick);
            this.mListView.MouseClick += new System.Windows.Forms.MouseEventHandler(this.mListView_MouseClick);
            this.mListView.SelectedIndexChanged += new System.EventHandler(this.mListView_SelectedIndexChanged);
            this.mListView.MouseUp += new System.Windows.Forms.MouseEventHandler(this.mListView_MouseUp);
            this.mListView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.mListView_KeyDown);
            this.mListView.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.mListView_ItemSelectionChanged);
            // 
            // progressPanel
            // 
            this.progressPanel.BackColor = System.Drawing.Color.Transparent;
            this.progressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.progressPanel.Label = "Loading";
            this.progressPanel.Location = new System.Drawing.Point(0, 0);
            this.progressPanel.Maximum = 100;
            this.progressPanel.Name = "progressPanel";
            this.progressPanel.Size = new System.Drawing.Size(899, 266);
            this.progressPanel.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressPanel.TabIndex = 2;
            this.progressPanel.Value = 0;
            this.progressPanel.Visible = false;
            // 
            // mSmallImages
            // 
            this.mSmallImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.mSmallImages.ImageSize = new System.Drawing.Size(16, 16);
            this.mSmallImages.TransparentColor = System.Drawing.Color.White;
            // 
            // mToolStripCmd
            // 
            this.mToolStripCmd.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mToolStripCmd.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTSBExpandAll,
            this.mTSBCollapseAll,
            this.mTSDDBView,
            this.mTSBShowHeader,
            this.toolStripSeparator4,
            this.mTSBReload,
            this.mTSBRefreshView,
            this.mTSBCompare,
            this.toolStripSeparator2,
            this.mTSBSave,
            this.mTSBSaveAs,
            this.toolStripSeparator1,
            this.mTSBPrint,
            this.mTSBCopy,
            this.mTSBSend,
            this.mTSTBoxSearch,
            this.toolStripLabel1,
            this.toolStripSeparator3});
            this.mToolStripCmd.Location = new System.Drawing.Point(0, 0);
            this.mToolStripCmd.Name = "mToolStripCmd";
            this.mToolStripCmd.Size = new System.Drawing.Size(899, 25);
            this.mToolStripCmd.TabIndex = 3;
            this.mToolStripCmd.Text = "Settings Commands";
            // 
            // mTSBExpandAll
            // 
            this.mTSBExpandAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBExpandAll.Image = global::Studio.View.Module.Document.Properties.Resources.Plus;
            this.mTSBExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBExpandAll.Name = "mTSBExpandAll";
            this.mTSBExpandAll.Size = new System.Drawing.Size(23, 22);
            this.mTSBExpandAll.Text = "ExpandItemAndChildrens all";
            this.mTSBExpandAll.Click += new System.EventHandler(this.OnExpandAll);
            // 
            // mTSBCollapseAll
            // 
            this.mTSBCollapseAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBCollapseAll.Image = global::Studio.View.Module.Document.Properties.Resources.Minus;
            this.mTSBCollapseAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCollapseAll.Name = "mTSBCollapseAll";
            this.mTSBCollapseAll.Size = new System.Drawing.Size(23, 22);
            this.mTSBCollapseAll.Text = "CollapseItemAndChildrens all";
            this.mTSBCollapseAll.Click += new System.EventHandler(this.OnCollapseAll);
            // 
            // mTSDDBView
            // 
            this.mTSDDBView.Image = global::Studio.View.Module.Document.Properties.Resources.Filter2HS;
            this.mTSDDBView.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSDDBView.Name = "mTSDDBView";
            this.mTSDDBView.Size = new System.Drawing.Size(58, 22);
            this.mTSDDBView.Text = "View";
            this.mTSDDBView.ToolTipText = "View filters";
            this.mTSDDBView.Visible = false;
            // 
            // mTSBShowHeader
            // 
            this.mTSBShowHeader.CheckOnClick = true;
            this.mTSBShowHeader.Image = global::Studio.View.Module.Document.Properties.Resources.DocumentEdit;
            this.mTSBShowHeader.ImageTransparentColor = System.Drawing.Color.Black;
            this.mTSBShowHeader.Name = "mTSBShowHeader";
            this.mTSBShowHeader.Size = new System.Drawing.Size(65, 22);
            this.mTSBShowHeader.Text = "Header ";
            this.mTSBShowHeader.ToolTipText = "Show or hide the file header ";
            this.mTSBShowHeader.CheckStateChanged += new System.EventHandler(this.OnHeaderVisibilityChange);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(6, 25);
            this.toolStripSeparator4.Visible = false;
            // 
            // mTSBReload
            // 
            this.mTSBReload.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBReload.Image = global::Studio.View.Module.Document.Properties.Resources.FolderOpen;
            this.mTSBReload.ImageTransparentColor = System.Drawing.Color.White;
            this.mTSBReload.Name = "mTSBReload";
            this.mTSBReload.Size = new System.Drawing.Size(23, 22);
            this.mTSBReload.Text = "Reload";
            this.mTSBReload.Visible = false;
            this.mTSBReload.Click += new System.EventHandler(this.OnReload);
            // 
            // mTSBRefreshView
            // 
            this.mTSBRefreshView.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBRefreshView.Image = global::Studio.View.Module.Document.Properties.Resources.RefreshDocViewHS;
            this.mTSBRefreshView.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBRefreshView.Name = "mTSBRefreshView";
            this.mTSBRefreshView.Size = new System.Drawing.Size(23, 22);
            this.mTSBRefreshView.Text = "Refresh";
            this.mTSBRefreshView.Click += new System.EventHandler(this.OnRefresh);
            // 
            // mTSBCompare
            // 
            this.mTSBCompare.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBCompare.Image = global::Studio.View.Module.Document.Properties.Resources.ConflictHS;
            this.mTSBCompare.ImageTransparentColor = System.Drawing.Color.Black;
            this.mTSBCompare.Name = "mTSBCompare";
            this.mTSBCompare.Size = new System.Drawing.Size(23, 22);
            this.mTSBCompare.Text = "Compare";
            this.mTSBCompare.Visible = false;
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBSave
            // 
            this.mTSBSave.Image = global::Studio.View.Module.Document.Properties.Resources.SaveAllHS;
            this.mTSBSave.ImageTransparentColor = System.Drawing.Color.Black;
            this.mTSBSave.Name = "mTSBSave";
            this.mTSBSave.Size = new System.Drawing.Size(51, 22);
            this.mTSBSave.Text = "Save";
            this.mTSBSave.Click += new System.EventHandler(this.OnSave);
            // 
            // mTSBSaveAs
            // 
            this.mTSBSaveAs.Image = global::Studio.View.Module.Document.Properties.Resources.saveHS;
            this.mTSBSaveAs.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBSaveAs.Name = "mTSBSaveAs";
            this.mTSBSaveAs.Size = new System.Drawing.Size(66, 22);
            this.mTSBSaveAs.Text = "Save As";
            this.mTSBSaveAs.Click += new System.EventHandler(this.OnSaveAs);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBPrint
            // 
            this.mTSBPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBPrint.Image = global::Studio.View.Module.Document.Properties.Resources.PanelPrinter;
            this.mTSBPrint.ImageTransparentColor = System.Drawing.Color.Black;
            this.mTSBPrint.Name = "mTSBPrint";
            this.mTSBPrint.Size = new System.Drawing.Size(23, 22);
            this.mTSBPrint.Text = "Print";
            this.mTSBPrint.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnTSBPrintMouseDown);
            // 
            // mTSBCopy
            // 
            this.mTSBCopy.Enabled = false;
            this.mTSBCopy.Image = global::Studio.View.Module.Document.Properties.Resources.CopyHS;
            this.mTSBCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCopy.Name = "mTSBCopy";
            this.mTSBCopy.Size = new System.Drawing.Size(52, 22);
            this.mTSBCopy.Text = "Copy";
            this.mTSBCopy.ToolTipText = "Copy current entry details to clipboard";
            this.mTSBCopy.Click += new System.EventHandler(this.OnCopy);
            // 
            // mTSBSend
            // 
            this.mTSBSend.Image = global::Studio.View.Module.Document.Properties.Resources.ToolbarShortcut;
            this.mTSBSend.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBSend.Name = "mTSBSend";
            this.mTSBSend.Size = new System.Drawing.Size(51, 22);
            this.mTSBSend.Text = "Send";
            this.mTSBSend.ToolTipText = "Send settings to Device";
            this.mTSBSend.Click += new System.EventHandler(this.OnSend);
            // 
            // mTSTBoxSearch
            // 
            this.mTSTBoxSearch.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.mTSTBoxSearch.Name = "mTSTBoxSearch";
            this.mTSTBoxSearch.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never;
            this.mTSTBoxSearch.Size = new System.Drawing.Size(100, 25);
            this.mTSTBoxSearch.ToolTipText = "Search";
            this.mTSTBoxSearch.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnSearchNext);
            this.mTSTBoxSearch.TextChanged += new System.EventHandler(this.OnSearch);
            // 
            // toolStripLabel1
            // 
            this.toolStripLabel1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripLabel1.Name = "toolStripLabel1";
            this.toolStripLabel1.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never;
            this.toolStripLabel1.Size = new System.Drawing.Size(44, 22);
            this.toolStripLabel1.Text = "Search:";
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never;
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // toolTip
            // 
            this.toolTip.AutomaticDelay = 0;
            this.toolTip.UseAnimation = false;
            // 
            // mSplitContainer
            // 
            this.mSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSplitContainer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mSplitContainer.Location = new System.Drawing.Point(0, 25);
            this.mSplitContainer.Name = "splitContainer";
            this.mSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // mSplitContainer.Panel1
            // 
            this.mSplitContainer.Panel1.Controls.Add(this.mTextBoxHeader);
            this.mSplitContainer.Panel1.Padding = new System.Windows.Forms.Padding(3);
            // 
            // mSplitContainer.Panel2
            // 
            this.mSplitContainer.Panel2.Controls.Add(this.mListView);
            this.mSplitContainer.Size = new System.Drawing.Size(899, 241);
            this.mSplitContainer.SplitterDistance = 33;
            this.mSplitContainer.TabIndex = 4;
            // 
            // mTextBoxHeader
            // 
            this.mTextBoxHeader.AcceptsReturn = true;
            this.mTextBoxHeader.AcceptsTab = true;
            this.mTextBoxHeader.BackColor = System.Drawing.SystemColors.Info;
            this.mTextBoxHeader.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.mTextBoxHeader.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTextBoxHeader.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTextBoxHeader.ForeColor = System.Drawing.SystemColors.InfoText;
            this.mTextBoxHeader.Location = new System.Drawing.Point(3, 3);
            this.mTextBoxHeader.Multiline = true;
            this.mTextBoxHeader.Name = "mTextBoxHeader";
            this.mTextBoxHeader.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.mTextBoxHeader.Size = new System.Drawing.Size(893, 27);
            this.mTextBoxHeader.TabIndex = 0;
            this.mTextBoxHeader.TextChanged += new System.EventHandler(this.OnHeaderDescriptionChanged);
            // 
            // DocumentDNP3
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(899, 266);
            this.Controls.Add(this.mSplitContainer);
            this.Controls.Add(this.mToolStripCmd);
            this.Controls.Add(this.progressPanel);
            this.DockAreas = WinFormsUI.Docking.DockAreas.Document;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Name = "DocumentDNP3";
            this.ShowHint = WinFormsUI.Docking.DockState.Document;
            this.TabText = "Settings";
            this.Text = "Settings";
            this.mToolStripCmd.ResumeLayout(false);
            this.mToolStripCmd.PerformLayout();
            this.mSplitContainer.Panel1.ResumeLayout(false);
            this.mSplitContainer.Panel1.PerformLayout();
            this.mSplitContainer.Panel2.ResumeLayout(false);
            this.mSplitContainer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// Builds the row context menu in code. It must run after InitializeComponent because the
        /// menu is created with components. The last two steps set the initial item visibility and
        /// hook Opening, so visibility is refreshed each time the menu opens.
        /// </summary>
        private void InitializeContextMenu()
        {
            mContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            mContextMenu.AutoSize = true;
            this.mElementTSIEditValue = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSIEditDescription = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSICollapse = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSIExpand = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSICollapseAll = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSIExpandAll = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSICopy = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSIExtract = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSISend = new System.Windows.Forms.ToolStripMenuItem();
            this.mElementTSS1 = new System.Windows.Forms.ToolStripSeparator();
            this.mElementTSS2 = new System.Windows.Forms.ToolStripSeparator();
            this.mElementTSS3 = new System.Windows.Forms.ToolStripSeparator();
            mContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mElementTSIEditValue,
            this.mElementTSIEditDescription,
            this.mElementTSIExtract,
            this.mElementTSISend,
            this.mElementTSS1,
            this.mElementTSICopy,
            this.mElementTSS2,
            this.mElementTSICollapse,
            this.mElementTSIExpand,
            this.mElementTSS3,
            this.mElementTSICollapseAll,
            this.mElementTSIExpandAll});
            // 
            // mElementTSIEditValue
            // 
            this.mElementTSIEditValue.Image = global::Studio.View.Module.Document.Properties.Resources.EditTableHS;
            this.mElementTSIEditValue.ImageTransparentColor = System.Drawing.Color.White;
            this.mElementTSIEditValue.Name = "mElementTSIEditValue";
            this.mElementTSIEditValue.Text = "Edit";
            this.mElementTSIEditValue.Click += new System.EventHandler(this.OnEditValue);
            // 
            // mElementTSIExtract
            // 
            this.mElementTSIExtract.Image = global::Studio.View.Module.Document.Properties.Resources.RightArrowHS;
            this.mElementTSIExtract.ImageTransparentColor = System.Drawing.Color.White;
            this.mElementTSIExtract.Name = "mElementTSIExtract";
            this.mElementTSIExtract.Text = "Extract";
            this.mElementTSIExtract.Click += new System.EventHandler(this.OnExtractElement);
            // 
            // mElementTSISend
            // 
            this.mElementTSISend.Image = global::Studio.View.Module.Document.Properties.Resources.RightArrowHS;
            this.mElementTSISend.ImageTransparentColor = System.Drawing.Color.White;
            this.mElementTSISend.Name = "mElementTSISend";
            this.mElementTSISend.Text = "Send";
            this.mElementTSISend.Click += new System.EventHandler(this.OnSendElement);
            // 
            // mElementTSIEditDescription
            // 
            this.mElementTSIEditDescription.Image = global::Studio.View.Module.Document.Properties.Resources.EditTableHS;
            this.mElementTSIEditDescription.ImageTransparentColor = System.Drawing.Color.White;
            this.mElementTSIEditDescription.Name = "mElementTSIEditValue";
            this.mElementTSIEditDescription.Text = "Change description";
            this.mElementTSIEditDescription.Click += new System.EventHandler(this.OnEditDescription);
            // 
            // mElementTSICollapse
            // 
            this.mElementTSICollapse.Name = "mElementTSICollapse";
            this.mElementTSICollapse.Text = "Collapse";
            this.mElementTSICollapse.Click += new System.EventHandler(this.OnCollapse);
            // 
            // mElementTSIExpand
            // 
            this.mElementTSIExpand.Name = "mElementTSIExpand";
            this.mElementTSIExpand.Text = "Expand";
            this.mElementTSIExpand.Click += new System.EventHandler(this.OnExpand);
            // 
            // mElementTSICollapseAll
            // 
            this.mElementTSICollapseAll.Name = "mElementTSICollapseAll";
            this.mElementTSICollapseAll.Text = "Collapse all";
            this.mElementTSICollapseAll.Click += new System.EventHandler(this.OnCollapseAll);
            this.mElementTSICollapseAll.Available = true;
            // 
            // mElementTSIExpandAll
            // 
            this.mElementTSIExpandAll.Name = "mElementTSIExpandAll";
            this.mElementTSIExpandAll.Text = "Expand all";
            this.mElementTSIExpandAll.Click += new System.EventHandler(this.OnExpandAll);
            this.mElementTSIExpandAll.Available = true;
            // 
            // mElementTSICopy
            // 
            this.mElementTSICopy.Image = global::Studio.View.Module.Document.Properties.Resources.CopyHS;
            this.mElementTSICopy.Name = "mElementTSICopy";
            this.mElementTSICopy.Text = "Copy selection";
            this.mElementTSICopy.Click += new System.EventHandler(this.OnCopy);

            // With nothing selected yet, this first pass hides the selection-dependent items.
            SelectNodeContextMenu();
            mContextMenu.Opening += mContextMenu_Opening;
        }

        /// <summary>
        /// Shows a wait cursor while SelectNodeContextMenu recomputes visibility, which includes
        /// the presenter's send and extract checks.
        /// </summary>
        private void mContextMenu_Opening(object sender, CancelEventArgs e)
        {
            Cursor temp = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            SelectNodeContextMenu();
            Cursor.Current = temp;
        }

        #region Tool strip button uses

        /// <summary>
        /// Both toolbar buttons are disabled, and DoEvents lets that repaint before ExpandAll runs.
        /// Afterwards the buttons are re-enabled and the columns sized to their headers.
        /// </summary>
        private void OnExpandAll(object sender, EventArgs e)
        {
            mTSBExpandAll.Enabled = false;
            mTSBCollapseAll.Enabled = false;
            Application.DoEvents();
            mListView.ExpandAll();
            mTSBExpandAll.Enabled = true;
            mTSBCollapseAll.Enabled = true;
            mListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
        }

        /// <summary>
        /// Expanding the selection changes which nodes are expanded, so the menu flag is set and
        /// Expand/Collapse visibility is rebuilt the next time the menu opens.
        /// </summary>
        private void OnExpand(object sender, EventArgs e)
        {
            mTSBExpandAll.Enabled = false;
            mTSBCollapseAll.Enabled = false;
            mListView.ExpandSelected();
            mRebuildContextMenu = true;
            mTSBExpandAll.Enabled = true;
            mTSBCollapseAll.Enabled = true;
            mListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
        }

        /// <summary>
        /// Same steps as OnExpandAll, collapsing every node instead.
        /// </summary>
        private void OnCollapseAll(object sender, EventArgs e)
        {
            mTSBExpandAll.Enabled = false;
            mTSBCollapseAll.Enabled = false;
            Application.DoEvents();
            mListView.CollapseAll();
            mTSBExpandAll.Enabled = true;
            mTSBCollapseAll.Enabled = true;
            mListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
        }

        /// <summary>
        /// Like OnExpand, but collapses the selected nodes.
        /// </summary>
        private void OnCollapse(object sender, EventArgs e)
        {
            mTSBExpandAll.Enabled = false;
            mTSBCollapseAll.Enabled = false;
            mListView.CollapseSelected();
            mRebuildContextMenu = true;
            mTSBExpandAll.Enabled = true;
            mTSBCollapseAll.Enabled = true;
            mListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
        }

        /// <summary>
        /// Context menu Edit follows the same path as a double-click or Enter: the first selected
        /// node, with the IP address list built for its name.
        /// </summary>
        private void OnEditValue(object sender, System.EventArgs e)
        {
            if (mListView.SelectedItems.Count > 0)
            {
                TreeListNode tlvi = mListView.SelectedItems[0] as TreeListNode;
                EditSelectedItem(tlvi, this.GetIpAddressListForValidation(tlvi.Text));
            }
        }

        /// <summary>
        /// Context menu note editing for the first selected node.
        /// </summary>
        private void OnEditDescription(object sender, EventArgs e)
        {
            if (mListView.SelectedItems.Count > 0)
            {
                TreeListNode tlvi = mListView.SelectedItems[0] as TreeListNode;
                EditSelectedItemDescription(tlvi);
            }
        }

        /// <summary>
        /// Extract passes the first selected node's element to the presenter's DownloadData; Send
        /// below passes it to UploadData. Each menu item is visible only when the presenter allows
        /// that action for the current selection.
        /// </summary>
        private void OnExtractElement(object sender, EventArgs e)
        {
            if (mListView.SelectedItems.Count > 0)
            {
                TreeListNode tlvi = mListView.SelectedItems[0] as TreeListNode;
                mPresenter.DownloadData(tlvi.DataObject as ASettingElement);
            }
        }

        private void OnSendElement(object sender, EventArgs e)
        {
            if (mListView.SelectedItems.Count > 0)
            {
                TreeListNode tlvi = mListView.SelectedItems[0] as TreeListNode;
                mPresenter.UploadData(tlvi.DataObject as ASettingElement);
            }
        }
        #endregion

        private System.Windows.Forms.ToolStripMenuItem mElementTSIEditValue;
        private System.Windows.Forms.ToolStripMenuItem mElementTSIEditDescription;

        private System.ComponentModel.IContainer components;
        private TreeListView mListView;
        private UCProgressPanel progressPanel;
        private System.Windows.Forms.ImageList mSmallImages;
        private System.Windows.Forms.ToolStrip mToolStripCmd;
        private System.Windows.Forms.ToolStripButton mTSBReload;
        private System.Windows.Forms.ToolStripButton mTSBSave;
        private System.Windows.Forms.ToolStripButton mTSBSend;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton mTSBSaveAs;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripTextBox mTSTBoxSearch;
        private System.Windows.Forms.ToolStripButton mTSBPrint;
        private System.Windows.Forms.ToolStripButton mTSBCompare;
        private System.Windows.Forms.SplitContainer mSplitContainer;
        private System.Windows.Forms.TextBox mTextBoxHeader;
        private System.Windows.Forms.ToolStripButton mTSBShowHeader;
        private System.Windows.Forms.ToolStripButton mTSBRefreshView;
        private System.Windows.Forms.ToolStripButton mTSBExpandAll;
        private System.Windows.Forms.ToolStripButton mTSBCollapseAll;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripButton mTSBCopy;
        private System.Windows.Forms.ToolStripDropDownButton mTSDDBView;
        private System.Windows.Forms.ToolStripLabel toolStripLabel1;

        /// <summary>
        /// Returns the data objects of the selected nodes that are ASettingElement, dropping any
        /// others. SelectNodeContextMenu passes them to the presenter's send and extract checks.
        /// </summary>
        private ASettingElement[] GetSelectedElements()
        {
            List<ASettingElement> treeListNodes = new List<ASettingElement>();

            foreach (TreeListNode selectedNode in mListView.SelectedNodes)
            {
                ASettingElement settElem = selectedNode.DataObject as ASettingElement;
                if (settElem != null)
                {
                    treeListNodes.Add(settElem);
                }
            }

            return treeListNodes.ToArray();
        }
        private System.Windows.Forms.ToolStripMenuItem mElementTSICollapse;
        private System.Windows.Forms.ToolStripMenuItem mElementTSIExpand;
        private System.Windows.Forms.ToolStripSeparator mElementTSS1;
        private System.Windows.Forms.ToolStripSeparator mElementTSS2;
        private System.Windows.Forms.ToolStripSeparator mElementTSS3;
        private System.Windows.Forms.ToolStripMenuItem mElementTSICollapseAll;
        private System.Windows.Forms.ToolStripMenuItem mElementTSIExpandAll;
        private System.Windows.Forms.ToolStripMenuItem mElementTSICopy;
        private System.Windows.Forms.ToolStripMenuItem mElementTSIExtract;
        private System.Windows.Forms.ToolStripMenuItem mElementTSISend;
        /// <summary>
        /// Recomputes context menu visibility only while the dirty flag is set, then clears it.
        /// Expand shows only when a selected node with children is collapsed, Collapse only when
        /// one is expanded, and the separator before them when either is shown. Extract and Send
        /// need a selection and the presenter's permission; Copy, the note item and the first
        /// separator need a selection; the third separator is always removed.
        /// </summary>
        private void SelectNodeContextMenu()
        {
            if (!mRebuildContextMenu)
            {
                return;
            }

            mRebuildContextMenu = false;
            bool selected = this.mListView.SelectedIndices.Count > 0;
            int selectedNodesCount = this.mListView.SelectedItems.Count;
            bool hasCollapsedNodes = false;
            bool hasExpandedNodes = false;
            bool isEnabled = false;
            bool hasNodes = false;

            if (selected)
            {
                // Each selected setting overwrites isEnabled, so with several settings selected,
                // Edit's visibility follows the last one in SelectedIndices. A selection of groups
                // only leaves it false and hides Edit.
                for (int i = 0; i < mListView.SelectedIndices.Count; i++)
                {
                    int index = mListView.SelectedIndices[i];
                    if (index >= 0)
                    {
                        var node = mListView.Items[index] as TreeListNode;
                        if (node != null)
                        {
                            ISetting setting = node.DataObject as ISetting;
                            if (setting != null)
                            {
                                isEnabled = setting.Enabled;
                            }
                            if (node.Nodes.Count > 0)
                            {
                                hasNodes = true;
                                if (node.Expanded)
                                {
                                    hasExpandedNodes = true;
                                }
                                else
                                {
                                    hasCollapsedNodes = true;
                                }
                            }
                        }
                    }
                }
            }

            ASettingElement[] settingElements = GetSelectedElements();
            bool allowSend = mPresenter.AllowSettingsSend(settingElements);
            bool allowExtract = mPresenter.AllowSettingsExtract(settingElements);

            mElementTSIExtract.Visible = (selected && allowExtract);
            mElementTSISend.Visible = (selected && allowSend);

            mElementTSIEditValue.Visible = isEnabled;
            mElementTSIEditDescription.Visible = selected;

            mElementTSS1.Visible = selected;

            mElementTSICopy.Visible = selected;
            mElementTSS2.Visible = (hasNodes && hasExpandedNodes) || (hasNodes && hasCollapsedNodes);
            mElementTSICollapse.Visible = hasNodes && hasExpandedNodes;
            mElementTSIExpand.Visible = hasNodes && hasCollapsedNodes;

            mElementTSS3.Available = false;
        }

        /// <summary>
        /// Edits a setting with an index list dialog. On OK the value is written,
        /// IndicateValueChanges compares the new presentation with the old value and flags the node
        /// if they differ, and UpdateView refreshes the rest. Cancel changes nothing.
        /// </summary>
        protected void EditIndexGlobal(TreeListNode tlvi, ISetting setting)
        {
            string oldValue = setting.Value;
            DialogSetting dlg = new DialogSetting(setting.Name, setting.Value, setting.IndexStrings);
            dlg.ShowDialog(this);
            if (dlg.DialogResult == DialogResult.OK)
            {
                setting.Value = dlg.NewSettingGlobal;
                this.IndicateValueChanges(setting, oldValue, tlvi);
                UpdateView();
            }
        }

        /// <summary>
        /// Edits the value using a numeric panel.
        /// </summary>
        /// <param name="tlvi">The tlvi.</param>
        /// <param name="Setting">The setting.</param>
        protected void EditNumeric(TreeListNode tlvi, ISetting setting)
        {
            // Keeps the raw Value as the old value. The dialog receives the setting's min, max and
            // step, with no unit.
            string oldValue = setting.Value;
            DialogNumeric dlg = new DialogNumeric(setting.Name, setting.Value, setting.MinValue, setting.MaxValue,
                                                  setting.StepSize, string.Empty, true, true, false, true, false);
            dlg.ShowDialog(this);
            if (dlg.DialogResult == DialogResult.OK)
            {
                setting.Value = dlg.NewValue;
                this.IndicateValueChanges(setting, oldValue, tlvi);
                UpdateView();
            }
        }

        /// <summary>
        /// Edits the value using a numeric panel.
        /// </summary>
        /// <param name="tlvi">The tlvi.</param>
        /// <param name="Setting">The setting.</param>
        protected void EditNumericUnit(TreeListNode tlvi, ISetting setting)
        {


            // Keeps ValuePresentation as the old value, the same form that IndicateValueChanges
            // compares, and has the dialog enforce the step size. The unit is shown in the dialog.
            string oldValue = setting.ValuePresentation;
            DialogNumeric dlg = new DialogNumeric(setting.Name, setting.Value,
                setting.MinValue, setting.MaxValue, setting.StepSize, setting.Unit, false, false);

            dlg.ValidateStepSize = true;
            dlg.ShowDialog(this);
            if (dlg.DialogResult == DialogResult.OK)
            {
                setting.Value = dlg.NewValue;
                this.IndicateValueChanges(setting, oldValue, tlvi);
                UpdateView();
            }
        }

        /// <summary>
        /// Opens the IP dialog with MinValue and StepSize, which ValidateSettings also uses as
        /// network and mask, plus the other-address list from GetIpAddressListForValidation and the
        /// parent group name. setting.Parent must not be null.
        /// </summary>
        protected void EditIpAddress(TreeListNode tlvi, ISetting setting, Dictionary<string, string> ipAddressList = null)
        {
            string oldValue = setting.ValuePresentation;
            DialogIpAddress dlg = new DialogIpAddress(setting.Name, setting.Value,
                setting.MinValue, setting.StepSize, ipAddressList, setting.Parent.Name);

            dlg.ShowDialog(this);
            if (dlg.DialogResult == DialogResult.OK)
            {
                setting.Value = dlg.NewValue;
                this.IndicateValueChanges(setting, oldValue, tlvi);
                UpdateView();
            }
        }

        /// <summary>
        /// Virtual method to edit the selected item value
        /// </summary>
        /// <param name="tlvi">Selected TreeListNode</param>
        protected virtual void EditSelectedItem(TreeListNode tlvi, Dictionary<string, string> ipAddressList = null)
        {
        }

        /// <summary>
        /// Opens the note editor for any element, group or setting. On OK the note cell shows the
        /// text on one line with newlines turned into spaces, and the tooltip gets the full text
        /// only when it is non-empty. IndicateDescriptionChanges then decides whether this counts
        /// as a change.
        /// </summary>
        protected virtual void EditSelectedItemDescription(TreeListNode tlvi)
        {
            if (tlvi == null)
                return;
            ISettingElement settings = tlvi.DataObject as ISettingElement;
            if (settings == null)
                return;

            PanelDescription dlg = new PanelDescription();
            dlg.Value = settings.Description;
            dlg.ShowDialog();
            if (dlg.DialogResult == DialogResult.OK)
            {
                string oldDescription = settings.Description;
                settings.Description = dlg.Value;
                tlvi.SubItems[2].Text = settings.Description.Replace('\n', ' ');
                if (!string.IsNullOrEmpty(settings.Description))
                    tlvi.ToolTipText = settings.Description;

                this.IndicateDescriptionChanges(settings, oldDescription, tlvi);
            }

        }

        /// <summary>
        /// Shows a balloon tooltip at the node's position, converted from list coordinates to
        /// screen coordinates and then to this form's. The message includes the cell address from
        /// FormatCellAddress. The tooltip is shown twice, the second time for 1500 ms.
        /// </summary>
        protected virtual void EditDisabled(TreeListNode tlvi)
        {
            Point p = base.PointToClient(mListView.PointToScreen(tlvi.Position));
            toolTip.ToolTipTitle = LanguageResources.GetString("Information");
            toolTip.ToolTipIcon = ToolTipIcon.Info;
            toolTip.IsBalloon = true;
            string message = string.Format("{0} ({1})", LanguageResources.GetString("ThisItemIsDisabledForEdition"),
            FormatCellAddress(tlvi.DataObject as ISetting));
            toolTip.Show(message, this, p, 1);
            toolTip.Show(message, this, p, 1500);
        }

        /// <summary>
        /// A note counts as changed when it goes from empty to non-empty or differs from the old
        /// text, with null and empty treated as equal. A changed element that is not yet modified
        /// is marked modified and turned blue, and settings (not groups) also get the blue flag
        /// image 6. An element already modified keeps its red look. Any change marks the document
        /// modified.
        /// </summary>
        public void IndicateDescriptionChanges(ISettingElement element, string oldDescription, TreeListNode tlvi)
        {
            if (element == null)
                return;

            bool changed = false;
            if (string.IsNullOrEmpty(oldDescription))
            {
                if (!string.IsNullOrEmpty(element.Description))
                    changed = true;
            }
            else if (!oldDescription.Equals(element.Description))
                changed = true;

            if (changed)
            {
                if (!element.IsModified)
                {
                    ISetting setting = element as ISetting;
                    if (setting != null)
                    {
                        tlvi.ImageIndex = 6; // Change icon
                        tlvi.ImageIndexCollapsed = 6;
                        tlvi.ImageIndexExpanded = 6;
                    }
                    tlvi.ForeColor = Color.Blue;

                    element.IsModified = true;
                }
                this.IsModified = true;
            }
        }

        /// <summary>
        /// Sets Hidden on element nodes and, for unmodified settings, restores the enabled or
        /// disabled colour along with image 0 or 1.
        /// </summary>
        private void UpdateItem(TreeListNode tlvi, bool hidden)
        {
            if (tlvi == null)
            {
                return;
            }

            if (tlvi.DataObject is ISettingElement)
            {
                tlvi.Hidden = hidden;
            }

            ISetting setting = tlvi.DataObject as ISetting;

            if ((setting != null) && (!setting.IsModified))
            {
                tlvi.ForeColor = (setting.Enabled) ? Color.Black : Color.Gray;
                tlvi.ImageIndex = (setting.Enabled) ? 0 : 1;
            }
        }

        /// <summary>
        /// When the setting's current presentation differs from oldValue, it returns true after
        /// flagging: the setting is marked modified, the node turns red with the red flag image 5,
        /// every ancestor is marked modified and turned red, the value cell is refreshed and the
        /// document marked modified. Otherwise it returns false and changes nothing.
        /// </summary>
        public bool IndicateValueChanges(ISetting setting, string oldValue, TreeListNode tlvi)
        {
            bool notModified = true;
            notModified = (setting.ValuePresentation.Equals(oldValue));
            if ((setting == null) || (setting.Value == null) || notModified)
            {
                return false;
            }

            setting.IsModified = true;

            tlvi.ForeColor = Color.Red;
            tlvi.ImageIndex = 5; // Change icon

            tlvi.ImageIndexCollapsed = 5;
            tlvi.ImageIndexExpanded = 5;

            TreeListNode currentTLVI = tlvi.Parent;
            while (currentTLVI != null)
            {
                ISettingElement currentSett = currentTLVI.DataObject as ISettingElement;
                if (currentSett != null)
                {
                    currentSett.IsModified = true;
                }
                currentTLVI.ForeColor = Color.Red;
                currentTLVI = currentTLVI.Parent;
            }

            tlvi.SubItems[1].Text = FormatValue(setting);
            mPresenter.IsModified = true;

            return true;
        }

        /// <summary>
        /// Implements IDocumentView.Close by closing the form, which runs OnFormClosing and its
        /// unsaved-changes prompt.
        /// </summary>
        void IDocumentView.Close()
        {
            Close();
        }

        #endregion
    }
}
