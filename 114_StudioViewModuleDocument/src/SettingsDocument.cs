/*
 * A docked WinForms document that shows a settings collection in a tree list view, with a header
 * text box, a toolbar, a context menu and a progress panel. The constructor takes the formatter,
 * presenter, event handlers, tree view, context menu and print manager from a factory, then builds
 * the layout. Loading goes through LoadData to the presenter; ShowData fills the header, builds
 * the model, binds it to the tree and builds the print document. Calls that may come from worker
 * threads (UpdateView, UpdateViewLight, SetViewState) are marshalled onto the tree view's UI
 * thread with Invoke. The mIsDataLoaded flag keeps OnActivated and OnEnter from searching until
 * the tree holds data.
 */
namespace Studio.View.Module.Document
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Drawing.Printing;
    using System.Text;
    using System.Windows.Forms;
    using Melrovex.TLV.Tree;
    using Studio.Data.Driver;
    using Studio.Data.Library;
    using Studio.View.Library;
    using Melrovex.Globalization;
    using System.Threading;
    using Studio.Data.Driver.Courier;
    using Studio.View.Module.Document.PrintDocuments;
    using Studio.View.Module.Document.SettingsDocumentMenus;
    using Studio.View.Module.Document.SettingsDocumentToolbars;
    using Studio.View.Module.Document.SettingsDocumentTreeListViews;
    using Studio.View.Module.Documents.SettingsDocumentFormatters;
    using Studio.View.Module.Documents.SettingsDocumentFactories;
    using Studio.View.Module.Document.ViewEvents;
    using Studio.View.Controls;
    using System.Collections.ObjectModel;

    /// <summary>
    /// Owns the view's controls and forwards data and save decisions to the presenter. Modification
    /// checks can be switched off, but no shown code switches them back on.
    /// </summary>
    public class SettingsDocument : AbstractFileDocument, ISettingsDocumentView
    {
        #region Protected Class - SettingsDocumentTimer

        /// <summary>
        /// Records one wall-clock time per EventType and writes the gaps between them to Trace
        /// output, so the cost of opening and refreshing a document can be measured.
        /// </summary>
        protected class SettingsDocumentTimer
        {
            /// <summary>
            /// Each member's integer value is used as an index into mEventTimes, so the member
            /// order fixes the list slots.
            /// </summary>
            public enum EventType
            {
                BaseConstructorStarted,
                InheritedConstructorFinished,
                BaseLoadDataStarted,
                BaseLoadDataFinished,
                FullRefreshStarted,
                FullRefreshFinished,
                Open,
            }

            // <summary> The list of timing's results </summary>
            private List<DateTime> mEventTimes;

            /// <summary>
            /// Constructor of the class.
            /// </summary>
            public SettingsDocumentTimer()
            {
                // Counts the enum members so the list gets one slot per event.
                int enumSize = Enum.GetValues(typeof(EventType)).GetLength(0);
                mEventTimes = new List<DateTime>();

                // Every slot starts at DateTime.MinValue. Indexing by any defined event is then
                // always valid, and an event never recorded prints as MinValue with a very large
                // duration.
                for (int i = 0; i < enumSize; i++)
                {
                    mEventTimes.Add(DateTime.MinValue);
                }
            }

            /// <summary>
            /// Writes the constructor, pre-load and load phases, plus the total from base
            /// constructor start to load finish. A gap of 1530 ms prints as "1.53sec(s)", since
            /// TotalMilliseconds is divided by 1000 and formatted with 0.00.
            /// </summary>
            public void PrintTimesForOpen()
            {
                StringBuilder builder = new StringBuilder();
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen() Open settings document started at: {0}.", mEventTimes[(int)EventType.BaseConstructorStarted]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()     Base constructor started at: {0}.", mEventTimes[(int)EventType.BaseConstructorStarted]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()     Inherited constructor finished at: {0}.", mEventTimes[(int)EventType.InheritedConstructorFinished]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()     Duration: {0:0.00}sec(s).", ((mEventTimes[(int)EventType.InheritedConstructorFinished] - mEventTimes[(int)EventType.BaseConstructorStarted]).TotalMilliseconds / 1000)); //Trace
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()");

                // Covers the time between the end of the constructors and the start of LoadData.
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()     FileProxy,Show:  {0:0.00}sec(s).", ((mEventTimes[(int)EventType.BaseLoadDataStarted] - mEventTimes[(int)EventType.InheritedConstructorFinished]).TotalMilliseconds / 1000));
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()");

                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()     Base load data started at: {0}.", mEventTimes[(int)EventType.BaseLoadDataStarted]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()     Base load data finished at: {0}.", mEventTimes[(int)EventType.BaseLoadDataFinished]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()     Duration:  {0:0.00}sec(s).", ((mEventTimes[(int)EventType.BaseLoadDataFinished] - mEventTimes[(int)EventType.BaseLoadDataStarted]).TotalMilliseconds / 1000));
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen()");

                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen() Open settings document finished at: {0}.", mEventTimes[(int)EventType.BaseLoadDataFinished]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForOpen() Duration:  {0:0.00}sec(s).", ((mEventTimes[(int)EventType.BaseLoadDataFinished] - mEventTimes[(int)EventType.BaseConstructorStarted]).TotalMilliseconds / 1000));
                // Goes to the configured trace listeners as one block.
                Trace.Write(builder.ToString()); //Trace
            }

            /// <summary>
            /// This method is in charge of displaying the result of the timing in the mode for edition.
            /// </summary>
            public void PrintTimesForEdition()
            {
                StringBuilder builder = new StringBuilder();
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForEdition() Full refresh started at: {0}.", mEventTimes[(int)EventType.FullRefreshStarted]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForEdition() Full refresh finished at: {0}.", mEventTimes[(int)EventType.FullRefreshFinished]);
                builder.AppendFormat("\nSettingsDocument::SettingsDocumentTimer::PrintTimesForEdition() Duration:  {0:0.00}sec(s).", ((mEventTimes[(int)EventType.FullRefreshFinished] - mEventTimes[(int)EventType.FullRefreshStarted]).TotalMilliseconds / 1000));
                Trace.Write(builder.ToString()); //Trace
            }

            /// <summary>
            /// Overwrites the slot, so a repeated event keeps only its latest time.
            /// </summary>
            public void SaveCurrentTime(EventType eventType)
            {
                // A cast value outside the enum, such as (EventType)99, would index past the list.
                // The check makes such a call a no-op instead of an exception.
                if (Enum.IsDefined(typeof(EventType), eventType))
                {
                    mEventTimes[(int)eventType] = DateTime.Now;
                }
            }
        }

        #endregion

        #region Delegates and Events
        /// <summary>
        /// Callback supplied through SetupCancel and run when the progress panel's cancel button is
        /// pressed.
        /// </summary>
        public delegate void CancelJob();

        // This delegate enables asynchronous calls for setting the control's property.
        private delegate void DelegateRvoidPboolPstringPbool(bool param, string message, bool theEnd);
        #endregion

        #region Fields

        // If true, the current view is able to write modifications.
        // If false, modifications are neither checked nor saved by this view.
        private bool mCanPerformWriteToFile = true;
        /// <summary>
        /// A field initializer runs before any constructor body, so the timer already exists for
        /// the first statement of the constructor.
        /// </summary>
        private SettingsDocumentTimer mSettingsDocumentTimer = new SettingsDocumentTimer();

        private SettingsDocumentFormatter mSettingsDocumentFormatter;
        private readonly SettingsDocumentPresenter mPresenter;
        private PrintDocumentManager mPrintDocumentManager;

        /// <summary>
        /// False until ShowData or UpdateView completes. While false, OnActivated and OnEnter skip
        /// SearchWithParameters.
        /// </summary>
        private bool mIsDataLoaded;

        // MVP: the view's objects used to manage the view's events
        private SettingsDocumentEvents mSettingsDocumentEvents;

        // object used to cancel the async job
        private CancelJob mCancelJob;

        /// <summary>
        /// Owns the context menu and tooltip created in InitializeComponent, and is disposed in
        /// Dispose.
        /// </summary>
        private System.ComponentModel.IContainer mComponents; //Required designer variable.

        // GUI components
        private UCProgressPanel mProgressPanel;
        private ToolTip mToolTip;
        private SettingsDocumentToolbar mToolbar;
        private SplitContainer mSplitContainer;
        /// <summary>
        /// Its second panel starts collapsed and hidden, so only the tree view's panel shows.
        /// </summary>
        public SplitContainer mPSLSplitContainer;
        private TextBox mTextBoxHeader;
        private SettingsDocumentTreeListView mTreeListView;
        private SettingsDocumentContextMenu mContextMenu;

        protected SettingsDocumentContextMenu ListTreeViewContextMenu { get { return mContextMenu; } }
        protected SettingsDocumentToolbar Toolbar { get { return mToolbar; } }
        protected SettingsDocumentPresenter Presenter { get { return mPresenter; } }

        public TreeListView TreeListViewAdv { get { return mTreeListView; } }
        public SettingsDocumentFormatter Formatter { get { return mSettingsDocumentFormatter; } }
        /// <summary>
        /// Reads through the print manager, which the constructor creates after
        /// InitializeComponent.
        /// </summary>
        public PrintDocument PrintDocument { get { return mPrintDocumentManager.PrintDocument; } }
        public ImageList DataImageList { get { return mTreeListView.DataImageList; } }

        /// <summary>
        /// Fixed at false, so the custom print dialogs below are not offered.
        /// </summary>
        public bool CustomPrintEnable { get { return false; } }

        protected SettingsDocumentTimer Timer { get { return mSettingsDocumentTimer; } }

        #endregion

        #region FactoryMethode

        /// <summary>
        /// The creation order matters. The presenter needs this view, the event objects need the
        /// presenter, InitializeComponent needs both the events and the presenter's model filters,
        /// and ShowHeader needs the toolbar built by InitializeComponent.
        /// </summary>
        protected SettingsDocument(SettingsDocumentFactory factory)
        {
            mSettingsDocumentTimer.SaveCurrentTime(SettingsDocumentTimer.EventType.BaseConstructorStarted);

            // Create Objects using factory
            mSettingsDocumentFormatter = factory.CreateSettingsDocumentFormatter();
            // Passes the partly built view to the presenter; none of the controls exist yet.
            mPresenter = factory.CreatePresenter(this);
            mSettingsDocumentEvents = factory.CreateSettingsDocumentEvents(mPresenter);

            // Initialize GUI components
            this.InitializeComponent(factory);

            // Created after the controls, because OnSetFileProxy and ShowData pass the tree view's
            // image list and root to it.
            mPrintDocumentManager = factory.CreatePrintDocumentManager();

            // Makes the header's visibility match the toolbar button's initial checked state.
            this.ShowHeader(mToolbar.TSBShowHeader.Checked);
            // Replaces the designer's fixed texts with localized ones.
            ChangeLanguage(LanguageResources.Manager);

            mIsDataLoaded = false;
        }

        #endregion

        #region ISettingsDocumentView Implementation

        /// <summary>
        /// <see cref="Studio.Data.Library.IFileProxy" />
        /// </summary>
        public IFileProxy FileProxy
        {
            get { return mPresenter.FileProxy; }
            // The proxy goes to the presenter first, because OnSetFileProxy reads
            // presenter.IsExternalFile to decide whether the Save button is shown.
            set
            {
                mPresenter.FileProxy = value;
                OnSetFileProxy(value);
            }
        }

        /// <summary>
        /// Maps straight onto the header text box's character limit.
        /// </summary>
        public int MaxCommentLength
        {
            get
            {
                return mTextBoxHeader.MaxLength;
            }
            set
            {
                mTextBoxHeader.MaxLength = value;
            }
        }

        public bool IsModified
        {
            get
            {
                return mPresenter.IsModified;
            }
        }

        public bool DataSelected
        {
            get
            {
                return mTreeListView.SelectedNodes.Count > 0;
            }
        }

        /// <summary>
        /// Language and DataModel are passed to presenter.OnBeforeLoad in LoadData, so they must be
        /// set before LoadData is called.
        /// </summary>
        public string Language { get; set; }

        public string DataModel { get; set; }

        /// <summary>
        /// Locks the check modification procedure. ( default is false )
        /// </summary>
        public void StopCheckingModification()
        {
            // After this, CheckModification and SaveModifications return true without saving.
            mCanPerformWriteToFile = false;
        }

        /// <summary>
        /// Checks to see if any changes have occured in the model. If there are any changes then show a save dialog to the user.
        /// </summary>
        /// <returns>Returns value indicating if the document is in the correct state for further operations. True if the 
        /// document has no changes or the user has requested to save. False if the user has cancelled.
        /// </returns> 
        public bool CheckModification()
        {
            // True unless the presenter's TrySave reports that the user cancelled.
            bool ret = true;

            if (mCanPerformWriteToFile)
            {
                if (mPresenter.IsModified)
                {
                    // Brings this document to the front before the presenter's save attempt, which
                    // may ask the user.
                    this.Activate();
                    ret = mPresenter.TrySave();
                }
            }

            return ret;
        }

        /// <summary>
        /// Saves the modifications to a file if the document is modified and checking of modifications is not locked.
        /// </summary>
        /// <returns>Returns if the save operation was sucessful or not.</returns>
        public bool SaveModifications()
        {
            bool ret = true;

            // Unlike CheckModification, this neither activates the document nor goes through
            // TrySave; it calls Save directly.
            if (mCanPerformWriteToFile && mPresenter.IsModified)
            {
                ret = mPresenter.Save();
            }

            return ret;
        }

        public virtual bool MergeFile(IFileProxy srcFileProxy)
        {
            return mPresenter.MergeFile(srcFileProxy);
        }

        public virtual int GetTemplateItemNum()
        {
            return mPresenter.GetTemplateItemNum();
        }

        /// <summary>
        /// <see cref="Studio.Data.Library.IFileProxy" />
        /// </summary>
        public virtual void LoadData(IFileProxy proxy)
        {
            // The hourglass turned on here is turned off by ShowData's finally block,
            // SetViewStateTLV or OnProgressCancel.
            Timer.SaveCurrentTime(SettingsDocumentTimer.EventType.BaseLoadDataStarted);

            EnableHourglass(true);
            mPresenter.OnBeforeLoad(DataModel, Language);
            mPresenter.LoadData();

            Timer.SaveCurrentTime(SettingsDocumentTimer.EventType.BaseLoadDataFinished);
            // Prints timings even if the presenter only started the load.
            Timer.PrintTimesForOpen();
        }

        #endregion

        /// <summary>
        /// show or hide header
        /// </summary>
        public void ShowHeader(bool show)
        {
            // Collapsing Panel1 gives the tree all of the split container's height, and disabling
            // it keeps the hidden text box out of focus.
            mTextBoxHeader.Visible = show;
            mSplitContainer.Panel1Collapsed = !show;
            mSplitContainer.Panel1.Enabled = show;
        }

        /// <summary>
        /// refresh the control
        /// </summary>
        public virtual void UpdateViewLight()
        {
            // On a worker thread, re-runs this method synchronously on the tree's UI thread and
            // returns, so the body below always runs on the UI thread.
            if (mTreeListView.InvokeRequired)
            {
                mTreeListView.Invoke((MethodInvoker)this.UpdateViewLight);
                return;
            }

            mTreeListView.BeginUpdate();

            // update TLV item
            SettingsDocumentBaseItem item = mTreeListView.SelectedNode.Tag as SettingsDocumentBaseItem;
            item.UpdateValues();

            mTreeListView.EndUpdate();

            SetupDocumentTitle(mPresenter.FileProxy);
            MarkAsModified(mPresenter.IsModified);
        }

        public virtual void ShowTemplate(bool val)
        {
            mTreeListView.ShowTemplate(val);
        }

        // Update view
        public void UpdateView()
        {
            // Called from another thread, this start time is recorded twice, once before Invoke
            // and again in the marshalled call, and the second time is kept.
            mSettingsDocumentTimer.SaveCurrentTime(SettingsDocumentTimer.EventType.FullRefreshStarted);

            // Cleared before the refresh so an activation during the rebuild does not search a
            // tree that is being rebuilt.
            mIsDataLoaded = false;
            if (mTreeListView.InvokeRequired)
            {
                mTreeListView.Invoke((MethodInvoker)this.UpdateView);
                return;
            }

            mTreeListView.BeginUpdate();

            // Rebuilds the whole model inside BeginUpdate/EndUpdate, so the tree repaints once
            // rather than for each node.
            mPresenter.SettingsDocumentModel.ForceUpdate();
            mIsDataLoaded = true;

            mTreeListView.EndUpdate();

            SetupDocumentTitle(mPresenter.FileProxy);
            MarkAsModified(mPresenter.IsModified);

            mSettingsDocumentTimer.SaveCurrentTime(SettingsDocumentTimer.EventType.FullRefreshFinished);
            mSettingsDocumentTimer.PrintTimesForEdition();
        }

        /// <summary>
        /// Also called from the constructor, so every control it touches must exist by then.
        /// </summary>
        public virtual void ChangeLanguage(IResourceManager rm)
        {
            mProgressPanel.Label = rm.GetString("Loading");
            this.Text = rm.GetString("Settings");

            mTreeListView.ChangeLanguage(rm);
            mContextMenu.ChangeLanguage(rm);
            mToolbar.ChangeLanguage(rm);

            // Passes an empty string rather than a language name.
            Presenter.SetUILanguage(string.Empty);
        }

        /// <summary>
        /// Runs the steps in order: header text, model build, binding to the tree, column widths, a
        /// pending address search, then the print document, which needs the filled tree root.
        /// </summary>
        public virtual void ShowData(string header, ISettingsCollection settings)
        {
            try
            {
                this.SetProgressMessage(LanguageResources.GetString("ProcessingData") + "...");

                // A null collection leaves the tree unchanged and shows "Error". The finally block
                // still ends the hourglass and sets mIsDataLoaded.
                if (settings == null)
                {
                    this.SetProgressMessage("Error");
                    return;
                }

                // Setting Text raises TextChanged, so the presenter's AnalyseHeader also runs for
                // the loaded header.
                mTextBoxHeader.Text = header;

                mTreeListView.BeginUpdate();

                mPresenter.SettingsDocumentModel.BuildModelData(settings);
                mTreeListView.Model = mPresenter.SettingsDocumentModel;

                // tree initialization
                mTreeListView.InitColumnsWidths();

                mTreeListView.EndUpdate();

                // Runs after EndUpdate, so the searcher sees the new nodes.
                SearchWithParameters();

                // create document for printing
                mPrintDocumentManager.CreateDocument(mPresenter.FileProxy, mTreeListView.DataImageList, mTreeListView.Root);
            }
            finally
            {
                // hide progress message
                EnableHourglass(false);
                // Set even when loading failed or returned early, which enables activation
                // searches.
                mIsDataLoaded = true;
            }
        }

        public override void RefreshIfRequired()
        {
            base.RefreshIfRequired();

            // The flag is cleared before searching, so one refresh request runs one search.
            if (RefreshRequired)
            {
                RefreshRequired = false;
                this.SearchWithParameters();
            }
        }

        /// <summary>
        /// Jumps to a cell given by a CompareInfo held in Parameters. Parameters is cleared first,
        /// so each request is used once even though OnActivated and OnEnter call this repeatedly.
        /// </summary>
        private void SearchWithParameters()
        {
            CompareInfo info = this.Parameters as CompareInfo;
            if (info != null)
            {
                this.Parameters = null;
                // The formatter turns the column and row into the address text that the tree's
                // searcher looks for.
                string address = mSettingsDocumentFormatter.FormatCellAddress(info.Column, info.Row);
                // Resets the searcher with no setup before searching for the address.
                mTreeListView.DataSearcher.SetupSearch(null);
                mTreeListView.DataSearcher.DoSearch(address);
            }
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

        /// <summary>
        /// With all set, returns a read-only snapshot copy of every node, which later tree changes
        /// do not affect. Otherwise returns the tree's current selection.
        /// </summary>
        public ReadOnlyCollection<TreeNodeAdv> GetDataForPrint(bool all)
        {
            if (all)
            {
                List<TreeNodeAdv> list = new List<TreeNodeAdv>(mTreeListView.AllNodes);
                return list.AsReadOnly();
            }
            else
            {
                return mTreeListView.SelectedNodes;
            }
        }

        /// <summary>
        /// Disabling locks the toolbar and shows the progress panel, while enabling hides it. A
        /// message gets "..." unless theEnd is set: "Saving" prints as "Saving...". Empty or null
        /// gives an empty label.
        /// </summary>
        private void SetViewStateTLV(bool enable, string message, bool theEnd)
        {
            mToolbar.Enabled = enable;

            if (enable)
            {
                mProgressPanel.Hide();
                EnableHourglass(false);
            }
            else
            {
                string msg = string.Empty;
                if (!(string.IsNullOrEmpty(message)))
                {
                    msg = theEnd ? message : message + "...";
                }

                mProgressPanel.Show(msg);

                if (theEnd)
                {
                    // At the end of a job, the bar is filled to its maximum instead of keeping the
                    // last reported value.
                    mProgressPanel.Value = mProgressPanel.Maximum;
                    EnableHourglass(false);
                }
            }

            // Forces an immediate repaint, so the panel change shows even while the UI thread
            // stays busy.
            this.Update();
        }

        /// <summary>
        /// ISettingsDocumentView interface implementation
        /// </summary>
        public void SetViewState(bool enable, string message, bool theEnd)
        {
            // The arguments are boxed into an array for Invoke. The call blocks the worker until
            // the UI thread has applied the state.
            if (mTreeListView.InvokeRequired)
            {
                object[] args = new object[] { enable, message, theEnd };
                mTreeListView.Invoke(new DelegateRvoidPboolPstringPbool(SetViewStateTLV), args);
                return;
            }
            else
            {
                this.SetViewStateTLV(enable, message, theEnd);
            }
        }

        /// <summary>
        /// ISettingsDocumentView.SetupCancel interface implementation
        /// </summary>
        /// <param name="cancelJobMethod"></param>
        public void SetupCancel(CancelJob cancelJobMethod)
        {
            // Replaces any earlier callback; null makes cancel only show the aborting message.
            mCancelJob = cancelJobMethod;
        }

        /// <summary>
        /// ISettingsDocumentView.SetProgress interface implementation
        /// </summary>
        /// <param name="current"></param>
        /// <param name="maximum"></param>
        public void SetProgress(int current, int maximum)
        {
            // Updates only a visible panel. Value is set before Maximum, and any exception from
            // either assignment is swallowed, so progress reports never fail the caller.
            try
            {
                if (mProgressPanel.Visible)
                {
                    mProgressPanel.Value = current;
                    mProgressPanel.Maximum = maximum;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// ISettingsDocumentView.SetProgressMessage interface implementation
        /// </summary>
        /// <param name="message"></param>
        public void SetProgressMessage(string message)
        {
            // Sets the label directly without Invoke, so callers must already be on the UI thread.
            mProgressPanel.Label = message;
        }

        #region Events Handling

        /// <summary>
        /// Closing is cancelled when the save prompt is cancelled. The base handler runs in every
        /// case, even if the check throws.
        /// </summary>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            try
            {
                if (this.CheckModification())
                {
                    // Moves focus to the tree before the presenter's close handling.
                    mTreeListView.Select();
                    mPresenter.OnClose();
                }
                else
                {
                    e.Cancel = true;
                }
            }
            finally
            {
                base.OnFormClosing(e);
            }
        }

        /// <summary>
        /// Lets the presenter select its related element on every activation, then runs any pending
        /// search once data is loaded.
        /// </summary>
        protected override void OnActivated(EventArgs e)
        {
            base.OnActivated(e);

            mPresenter.SelectRelatedElement();
            if (mIsDataLoaded)
            {
                SearchWithParameters();
            }
        }

        /// <summary>
        /// Same steps as OnActivated, for focus entering the document without form activation.
        /// </summary>
        protected override void OnEnter(EventArgs e)
        {
            base.OnEnter(e);

            mPresenter.SelectRelatedElement();
            if (mIsDataLoaded)
            {
                SearchWithParameters();
            }
        }

        /// <summary>
        /// Rebuilds the print document for the new proxy and hides Save for external files. The
        /// base handler runs even if either step throws.
        /// </summary>
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            try
            {
                mPrintDocumentManager.CreateDocument(proxy, mTreeListView.DataImageList, mTreeListView.Root);
                mToolbar.TSBSave.Available = !mPresenter.IsExternalFile;
            }
            finally
            {
                base.OnSetFileProxy(proxy);
            }
        }

        /// <summary>
        /// Stops modification checks before cancelling, so a later close neither prompts nor saves
        /// the partly processed data.
        /// </summary>
        private void OnProgressCancel(object sender, EventArgs e)
        {
            if (mCancelJob != null)
            {
                this.StopCheckingModification();
                mCancelJob.Invoke();
            }

            this.SetProgressMessage(LanguageResources.GetString("Aborting") + "...");

            EnableHourglass(false);
        }

        /// <summary>
        /// Runs on every TextChanged, including each keystroke and programmatic text changes.
        /// </summary>
        private void OnHeaderDescriptionChanged(object sender, EventArgs e)
        {
            mPresenter.AnalyseHeader(mTextBoxHeader.Text);
        }

        /// <summary>
        /// Shows a wait cursor while the menu rebuilds its items. The previous cursor is restored
        /// in finally even if the refresh throws.
        /// </summary>
        private void OnContextMenuOpening(object sender, CancelEventArgs e)
        {
            Cursor prevCursor = Cursor.Current;
            try
            {
                Cursor.Current = Cursors.WaitCursor;

                SettingsDocumentContextMenu menu = sender as SettingsDocumentContextMenu;
                if (menu != null)
                {
                    // Refreshes only when the menu was opened from a settings tree view.
                    SettingsDocumentTreeListView tlv = menu.SourceControl as SettingsDocumentTreeListView;
                    if (tlv != null)
                    {
                        mContextMenu.Refresh(tlv, mPresenter);
                    }
                }
            }
            finally
            {
                Cursor.Current = prevCursor;
            }
        }
        #endregion

        /// <summary>
        /// Applies the proxy's title and the modified mark without touching the tree.
        /// </summary>
        public void RefreshDocumentTitle()
        {
            SetupDocumentTitle(Presenter.FileProxy);
            MarkAsModified(Presenter.IsModified);
        }

        /// <summary>
        /// Default for documents without logic groups: no cell belongs to one.
        /// </summary>
        public virtual bool BelongsToLogicGroup(int column, int row)
        {
            return false;
        }

        /// <summary>
        /// Default with no stored data: returns null.
        /// </summary>
        public virtual byte[] LoadPSL()
        {
            return null;
        }

        /// <summary>
        /// Default that reports nothing as saved.
        /// </summary>
        public virtual bool SavePSL(byte[] arr)
        {
            return false;
        }

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Every disposal exception is swallowed, and base.Dispose is still attempted, so
            // closing the window never throws from here.
            try
            {
                if (disposing && mComponents != null)
                {
                    mComponents.Dispose();
                }

                if (disposing)
                {
                    if (mTreeListView != null)
                    {
                        mTreeListView.Dispose();
                    }

                    if (mPresenter != null)
                    {
                        mPresenter.Dispose();
                    }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                try
                {
                    base.Dispose(disposing);
                }
                catch (Exception)
                {
                }
            }
        }

        #endregion

        #region GUI Designer
        ///<summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        ///</summary>
        private void InitializeComponent(SettingsDocumentFactory factory)
        {
            mComponents = new System.ComponentModel.Container();
            mContextMenu = factory.CreateContextMenu(mComponents, mSettingsDocumentEvents.ContextEvents);
            mToolbar = new SettingsDocumentToolbar(mSettingsDocumentEvents.ToolbarEvents, mPresenter.SettingsDocumentModel.Filters);
            mTreeListView = factory.CreateTreeListView();
            mProgressPanel = new Studio.View.Controls.UCProgressPanel();
            mToolTip = new System.Windows.Forms.ToolTip(mComponents);
            this.mSplitContainer = new System.Windows.Forms.SplitContainer();
            this.mPSLSplitContainer = new System.Windows.Forms.SplitContainer();
            this.mTextBoxHeader = new System.Windows.Forms.TextBox();
            this.mSplitContainer.Panel1.SuspendLayout();
            this.mSplitContainer.Panel2.SuspendLayout();
            this.mSplitContainer.SuspendLayout();
            this.mPSLSplitContainer.Panel1.SuspendLayout();
            this.mPSLSplitContainer.Panel2.SuspendLayout();
            this.mPSLSplitContainer.SuspendLayout();
            this.SuspendLayout();
            // 
            // mProgressPanel
            // 
            this.mProgressPanel.BackColor = System.Drawing.Color.Transparent;
            this.mProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProgressPanel.Label = "Loading";
            this.mProgressPanel.Location = new System.Drawing.Point(0, 0);
            this.mProgressPanel.Maximum = 100;
            this.mProgressPanel.Name = "mProgressPanel";
            this.mProgressPanel.Size = new System.Drawing.Size(899, 266);
            this.mProgressPanel.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.mProgressPanel.TabIndex = 2;
            this.mProgressPanel.Value = 0;
            this.mProgressPanel.Visible = false;
            this.mProgressPanel.SuspendLayout();
            this.mProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProgressPanel.Label = LanguageResources.GetString("Loading");
            this.mProgressPanel.Cancel += new System.EventHandler(this.OnProgressCancel);
            this.mProgressPanel.Style = System.Windows.Forms.ProgressBarStyle.Blocks;
            this.mProgressPanel.ResumeLayout();
            // 
            // mToolTip
            // 
            this.mToolTip.AutomaticDelay = 0;
            this.mToolTip.UseAnimation = false;
            // 
            // mSplitContainer
            // 
            this.mSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSplitContainer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mSplitContainer.Location = new System.Drawing.Point(0, 25);
            this.mSplitContainer.Name = "mSplitContainer";
            this.mSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
            //
            // mPSLSplitContainer
            //
            this.mPSLSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mPSLSplitContainer.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mPSLSplitContainer.Location = new System.Drawing.Point(0, 25);
            this.mPSLSplitContainer.Name = "mPSLSplitContainer";
            this.mPSLSplitContainer.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.mPSLSplitContainer.Panel2Collapsed = true;
            this.mPSLSplitContainer.Panel2.Hide();
            // 
            // mSplitContainer.Panel1
            // 
            this.mSplitContainer.Panel1.Controls.Add(this.mTextBoxHeader);
            this.mSplitContainer.Panel1.Padding = new System.Windows.Forms.Padding(3);
            // 
            // mSplitContainer.Panel2
            // 
            this.mSplitContainer.Panel2.Controls.Add(this.mPSLSplitContainer);
            // 
            // mPSLSplitContainer.Panel1
            // 
            this.mPSLSplitContainer.Panel1.Controls.Add(this.mTreeListView);
            this.mPSLSplitContainer.Panel1.Padding = new System.Windows.Forms.Padding(3);
            // 
            this.mSplitContainer.Size = new System.Drawing.Size(899, 241);
            this.mSplitContainer.SplitterDistance = 33;
            this.mSplitContainer.TabIndex = 4;
            // 
            // mTextBoxHeader
            // 
            this.mTextBoxHeader.AcceptsReturn = true;
            this.mTextBoxHeader.AcceptsTab = true;
            this.mTextBoxHeader.BackColor = System.Drawing.SystemColors.Info;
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
            // SettingsDocument
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(899, 266);
            this.Controls.Add(this.mSplitContainer);
            this.Controls.Add(this.mProgressPanel);
            this.DockAreas = WinFormsUI.Docking.DockAreas.Document;
            this.KeyPreview = true;
            this.Name = "DocumentSettings";
            this.ShowHint = WinFormsUI.Docking.DockState.Document;
            this.TabText = "Settings";
            this.Text = "Settings";
            this.mSplitContainer.Panel1.ResumeLayout(false);
            this.mSplitContainer.Panel1.PerformLayout();
            this.mSplitContainer.Panel2.ResumeLayout(false);
            this.mSplitContainer.ResumeLayout(false);
            this.mPSLSplitContainer.Panel1.ResumeLayout(false);
            this.mPSLSplitContainer.Panel1.PerformLayout();
            this.mPSLSplitContainer.Panel2.ResumeLayout(false);
            this.mPSLSplitContainer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

            // mTreeListView
            mTreeListView.ContextMenuStrip = mContextMenu;
            mTreeListView.ToolStrip = mToolbar;
            mTreeListView.DisableDefaultAppKeyBehaviour = true;

            // events
            mTreeListView.NodeMouseDoubleClick += new EventHandler<TreeNodeAdvMouseEventArgs>(mSettingsDocumentEvents.TreeListViewEvents.OnNodeMouseDoubleClick);
            mTreeListView.NodeMouseClick += new EventHandler<TreeNodeAdvMouseEventArgs>(mSettingsDocumentEvents.TreeListViewEvents.OnNodeMouseClick);
            mTreeListView.SelectionChanged += new EventHandler(mSettingsDocumentEvents.TreeListViewEvents.OnSelectionChanged);
            mTreeListView.KeyDown += new KeyEventHandler(mSettingsDocumentEvents.TreeListViewEvents.OnKeyDown);
            mTreeListView.KeyUp += new KeyEventHandler(mSettingsDocumentEvents.TreeListViewEvents.OnKeyUp);
            mTreeListView.ColumnWidthChanged += new EventHandler<TreeColumnEventArgs>(mSettingsDocumentEvents.TreeListViewEvents.ColumnWidthChanged);

            mToolbar.TreeListView = mTreeListView;

            mContextMenu.Tag = mTreeListView;

            Controls.Add(mToolbar);

            mContextMenu.Opening += new CancelEventHandler(this.OnContextMenuOpening);
        }

        #endregion

        #region Auto generated methods

        /// <summary>
        /// The explicit interface member forwards to Form.Close, which runs OnFormClosing and may
        /// be cancelled there by the save prompt.
        /// </summary>
        void IDocumentView.Close()
        {
            this.Close();
        }

        #endregion
    }
}
