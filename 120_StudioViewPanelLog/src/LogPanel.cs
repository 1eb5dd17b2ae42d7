/*
 * Shows log entries in a dockable grid, with toolbar buttons to filter by level, move the
 * selection, copy an entry, refresh, clear and switch line wrapping. A bulk load needs three calls
 * in order: PrepareToCollectInformation resets the counters and the row queue, CollectInformation
 * builds one row per entry into the queue, and ApplyCollectedInformation moves the queued rows
 * into the grid on the UI thread. Single entries take a separate path through InsertEvent and
 * ShowRow. CreateDataGridViewRow counts every entry by level and reads the presenter's visibility
 * flags, which the filter buttons set. The counters, the row queue and the lazily built details
 * panel are guarded by classLock.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Studio.MsgBox;
using Studio.View.Library;
using WinFormsUI.Docking;

using Studio.Infrastructure;

namespace Studio.View.Panel.Log
{
    using Melrovex.Common;

    public partial class LogPanel : DockContent, ILogPanelView, IView
    {
        /// <summary>
        /// Count of information entries seen since the last PrepareToCollectInformation, hidden
        /// ones included; shown on the Messages button.
        /// </summary>
        private int mCountInformation;

        private int mCountWarning;

        private int mCountError;

        /// <summary>
        /// The lock is the LogPanel Type object, so every LogPanel instance shares this one lock.
        /// </summary>
        private readonly object classLock = typeof(LogPanel);

        private LogPanelPresenter mPresenter;

        private List<System.Windows.Forms.ListViewItem> collection = new List<ListViewItem>();

        /// <summary>
        /// Created on first use through PanelDetails; stays null until then, which ChangeLanguage
        /// checks.
        /// </summary>
        private LogDetailsPanel mPanelDetails;

        /// <summary>
        /// Rows built by CollectInformation that wait here for ApplyCollectedInformation; read and
        /// written only under classLock.
        /// </summary>
        private Queue<DataGridViewRow> rows = new Queue<DataGridViewRow>();

        /// <summary>
        /// The presenter takes the initial Checked state of the three filter buttons, so it must be
        /// created after InitializeComponent sets them.
        /// </summary>
        public LogPanel()
        {
            InitializeComponent();

            mPresenter = new LogPanelPresenter(this, mTSBMessage.Checked, mTSBWarning.Checked, mTSBError.Checked);

            UpdateWindowText();
        }

        /// <summary>
        /// Starts event delivery to the presenter; Uninstall stops it.
        /// </summary>
        public void Install()
        {
            mPresenter.EventLoggerAttach();
        }

        public void Uninstall()
        {
            mPresenter.EventLoggerDetach();
        }

        /// <summary>
        /// Restoring the saved wrap setting runs SetupWrapContent, which clears the grid and starts
        /// a load, so a load begins each time the panel loads.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            try
            {
                mWrapTSMI.Checked = Studio.Settings.Properties.Settings.Default.StudioLoggerWrapLine;
                SetupWrapContent(mWrapTSMI.Checked);
                // Skipped in the designer so the designer-time texts are not replaced.
                if (!DesignMode)
                {
                    ChangeLanguage(Melrovex.Globalization.LanguageResources.Manager);
                }
            }
            finally
            {
                // In finally so the base load still runs if reading settings or localizing throws.
                base.OnLoad(e);
            }
        }

        /// <summary>
        /// Moves the selection one row down and returns whether yet another row follows, which the
        /// Down button uses as its enabled state. With 5 rows and index 3 selected, index 4 is
        /// selected and the result is 4 &lt; 4, false. With nothing selected it returns false and
        /// changes nothing.
        /// </summary>
        public bool SelectNext()
        {
            if (mDataGridView.SelectedRows.Count == 0)
            {
                return false;
            }

            var index = mDataGridView.SelectedRows[0].Index;

            if (index < mDataGridView.Rows.Count - 1)
            {
                ++index;
                mDataGridView.ClearSelection();
                mDataGridView.Rows[index].Selected = true;

                // The grid is scrolled only while the panel is active or docked at the bottom.
                if (IsActivated || VisibleState == DockState.DockBottom)
                {
                    ScrollGridToSelectedRow();
                }
            }

            return index < mDataGridView.Rows.Count - 1;
        }

        /// <summary>
        /// Brings the selected row into view and keeps one row of context above it. Example: 8 rows
        /// are displayed from row 10 and row 18 is selected; 18 - 10 = 8 is more than 7, so the
        /// first displayed row becomes 18 - 8 + 1 = 11.
        /// </summary>
        private void ScrollGridToSelectedRow()
        {
            if (mDataGridView.SelectedRows.Count == 0)
            {
                return;
            }

            var firstDisplayedRow = mDataGridView.FirstDisplayedScrollingRowIndex;
            var selectedRow = mDataGridView.SelectedRows[0].Index;
            var displayedCountRows = mDataGridView.DisplayedRowCount(false);

            // Taken before the first adjustment, so the second check still measures against the
            // original top row.
            var topDistance = selectedRow - firstDisplayedRow;

            if (selectedRow - firstDisplayedRow > displayedCountRows - 1)
            {
                mDataGridView.FirstDisplayedScrollingRowIndex = selectedRow - displayedCountRows + 1 < 0 ? 0 : selectedRow - displayedCountRows + 1;
            }

            // The selected row is at or above the top row: with row 10 selected and row 10 on top,
            // the top row becomes 9, clamped to 0.
            if (topDistance - 1 < 0)
            {
                mDataGridView.FirstDisplayedScrollingRowIndex = selectedRow - 1 < 0 ? 0 : selectedRow - 1;
            }
        }

        /// <summary>
        /// True when a row is selected and it is not the last one.
        /// </summary>
        public bool CanSelectNext
        {
            get
            {
                return mDataGridView.SelectedRows.Count > 0 && mDataGridView.SelectedRows[0].Index < mDataGridView.Rows.Count - 1;
            }
        }

        public bool CanSelectPrevious
        {
            get
            {
                return mDataGridView.SelectedRows.Count > 0 && mDataGridView.SelectedRows[0].Index > 0;
            }
        }

        /// <summary>
        /// Moves the selection one row up and returns whether a row still lies above it. Selecting
        /// index 1 moves to 0 and returns false; with nothing selected it returns false.
        /// </summary>
        public bool SelectPrevious()
        {
            if (mDataGridView.SelectedRows.Count == 0)
            {
                return false;
            }

            var index = mDataGridView.SelectedRows[0].Index;
            if (index > 0)
            {
                --index;
                mDataGridView.ClearSelection();
                mDataGridView.Rows[index].Selected = true;

                if (IsActivated || VisibleState == DockState.DockBottom)
                {
                    ScrollGridToSelectedRow();
                }
            }

            return index > 0;
        }

        /// <summary>
        /// Builds a multi-line text of the selected entry's fields, with its binary data in Base64,
        /// and puts it on the clipboard. Nothing is copied when nothing is selected or the row's
        /// Tag holds no EventLogEntry, as with rows added through InsertEvent(string,
        /// EventLogEntryType).
        /// </summary>
        public void CopyToClipboard()
        {
            if (mDataGridView.SelectedRows.Count <= 0)
            {
                return;
            }

            var item = mDataGridView.SelectedRows[0].Tag as EventLogEntry;

            if (item != null)
            {
                var res = new StringBuilder();

                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Event Type:\t{0}\r\n", item.EntryType.ToString());
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Event Source:\t{0}\r\n", item.Source);
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Event Category:\t{0}\r\n", item.Category);
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Event ID:\t{0}\r\n", item.InstanceId.ToString(System.Globalization.CultureInfo.InvariantCulture));
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Date:\t{0}\r\n", item.TimeGenerated.ToShortDateString());
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Time:\t{0}\r\n", item.TimeGenerated.ToLongTimeString());
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "User:\t{0}\r\n", item.UserName);
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Computer:\t{0}\r\n", item.MachineName);
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Description:\r\n{0}\r\n", item.Message);
                res.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "Data:\r\n{0}\r\n", Convert.ToBase64String(item.Data));
                ClipboardWrapper.SetDataObject(res.ToString(), true);
            }
        }

        private void OnUpClick(object sender, EventArgs e)
        {
            // The moved selection also raises SelectionChanged, which recomputes all three
            // navigation buttons.
            mTSBUp.Enabled = SelectPrevious();
        }

        private void OnDownClick(object sender, EventArgs e)
        {
            mTSBDown.Enabled = SelectNext();
        }

        private void OnCopyClick(object sender, EventArgs e)
        {
            CopyToClipboard();
        }

        private void OnRefreshClick(object sender, EventArgs e)
        {
            // Reloads the list through the presenter.
            mPresenter.StartLoadOperation();
        }

        /// <summary>
        /// Clears only after the user answers Yes; the default button is the second one, No.
        /// </summary>
        private void OnClearClick(object sender, EventArgs e)
        {
            IApplicationController application = ServicesManager.Get<IApplicationController>();

            if (StudioMessageBox.Show(application.GetActiveForm(),
                                      Melrovex.Globalization.LanguageResources.GetString("DoYouWantToClearEventList") + "?",
                                      Melrovex.Globalization.LanguageResources.GetString("Question"),
                                      MessageBoxButtons.YesNo,
                                      MessageBoxIcon.Question,
                                      MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                mPresenter.StartClearOperation();
        }

        /// <summary>
        /// CheckOnClick has already flipped Checked when Click is raised, so the new state is
        /// passed on.
        /// </summary>
        private void OnInformationClick(object sender, EventArgs e)
        {
            mPresenter.InformationVisible = mTSBMessage.Checked;
        }

        private void OnWarningClick(object sender, EventArgs e)
        {
            mPresenter.WarningsVisible = mTSBWarning.Checked;
        }

        private void OnErrorClick(object sender, EventArgs e)
        {
            mPresenter.ErrorsVisible = mTSBError.Checked;
        }

        /// <summary>
        /// Activates the content, then its Pane, or its PanelPane when Pane is null. Null or
        /// disposing panels are ignored.
        /// </summary>
        protected void ActivatePanel(DockContent panel)
        {
            if (panel == null || panel.Disposing)
                return;

            panel.Activate();
            if (panel.Pane != null)
            {
                panel.Pane.Activate();
            }
            else if (panel.PanelPane != null)
            {
                panel.PanelPane.Activate();
            }
        }

        /// <summary>
        /// Shows the panel in this panel's DockPanel; null is ignored.
        /// </summary>
        protected void ShowPanel(DockContent panel)
        {
            if (panel != null)
                panel.Show(DockPanel);
        }

        /// <summary>
        /// Creates the details panel on first use, under classLock so concurrent callers get the
        /// same instance.
        /// </summary>
        private LogDetailsPanel PanelDetails
        {
            get
            {
                lock (classLock)
                {
                    if (mPanelDetails == null)
                    {
                        mPanelDetails = new LogDetailsPanel(this);
                    }
                }
                return mPanelDetails;
            }
        }

        /// <summary>
        /// Sets the window text from the current language. TabText gets a trailing space, the same
        /// as in ChangeLanguage.
        /// </summary>
        private void UpdateWindowText()
        {
            Text = Melrovex.Globalization.LanguageResources.GetString("StudioLog");

            TabText = String.Format("{0} ", Text);
            ToolTipText = Text;
        }

        /// <summary>
        /// Reapplies all localized texts from rm; a null rm changes nothing. The filter button
        /// texts put the current count before the localized label, such as "3 Errors".
        /// </summary>
        public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            if (rm == null)
                return;

            // Headers
            Text = rm.GetString("StudioLog");

            TabText = String.Format("{0} ", Text);
            ToolTipText = Text;

            // Buttons
            mTSBError.Text = String.Format(Melrovex.Globalization.LanguageResources.CultureInformation, "{0} {1}", mCountError, rm.GetString("Errors"));
            mTSBWarning.Text = String.Format(Melrovex.Globalization.LanguageResources.CultureInformation, "{0} {1}", mCountWarning, rm.GetString("Warnings"));
            mTSBMessage.Text = String.Format(Melrovex.Globalization.LanguageResources.CultureInformation, "{0} {1}", mCountInformation, rm.GetString("Information"));
            mTSBCopy.Text = rm.GetString("Copy");
            mTSBError.ToolTipText = rm.GetString("ShowHideErrors");
            mTSBWarning.ToolTipText = rm.GetString("ShowHideWarnings");
            mTSBMessage.ToolTipText = rm.GetString("ShowHideMessages");
            mTSBRefresh.Text = rm.GetString("Refresh");
            mTSBRefresh.ToolTipText = rm.GetString("RefreshList");
            mTSBClear.Text = rm.GetString("Clear");
            mTSBClear.ToolTipText = rm.GetString("ClearEventList");
            mTSBDown.ToolTipText = rm.GetString("ShowNextEntry");
            mTSBUp.ToolTipText = rm.GetString("ShowPreviousEntry");
            mTSBCopy.ToolTipText = rm.GetString("CopyAllDetailsToTheClipboard");

            // Headers
            DateColumn.HeaderText = rm.GetString("DateAndTime");
            mIconColumn.Description = rm.GetString("Level");
            mLevelColumn.HeaderText = rm.GetString("Level");
            DescriptionColumn.HeaderText = rm.GetString("Message");

            //menu
            mOptionsDropDownButton.Text = rm.GetString("Options");
            mOptionsDropDownButton.ToolTipText = rm.GetString("Options");
            mWrapTSMI.Text = rm.GetString("WrapMessages");

            // Details
            if (mPanelDetails != null)
            {
                mPanelDetails.ChangeLanguage(rm);
            }
        }

        #region Methods for asynchronous filling Event

        /// <summary>
        /// Must come first in a bulk load: counters restart at zero and queued rows are dropped.
        /// </summary>
        public void PrepareToCollectInformation()
        {
            lock (classLock)
            {
                mCountInformation = 0;
                mCountWarning = 0;
                mCountError = 0;
                collection.Clear();
                rows.Clear();
            }
        }

        /// <summary>
        /// The row is null when the entry's level is hidden, so only visible entries are queued,
        /// though all of them are counted.
        /// </summary>
        public void CollectInformation(EventLogEntry entry)
        {
            lock (classLock)
            {
                DataGridViewRow row = CreateDataGridViewRow(entry);
                if (row != null)
                    rows.Enqueue(row);
            }
        }

        /// <summary>
        /// Shows the time in local time; date and time are formatted with the current culture.
        /// </summary>
        private DataGridViewRow CreateDataGridViewRow(EventLogEntry entry)
        {
            return CreateDataGridViewRow(entry.TimeGenerated.ToLocalTime().ToShortDateString(),
                                         entry.TimeGenerated.ToLocalTime().ToLongTimeString(),
                                         entry.Message,
                                         entry.EntryType,
                                         entry);
        }

        /// <summary>
        /// Counts the entry under its level and returns null when that level is hidden. Types other
        /// than Warning and Error count as information. For a visible row, the cells come from the
        /// grid's columns, so the values go in column order: icon, level, date and time, message.
        /// The entry is stored in Tag for copying and details.
        /// </summary>
        private DataGridViewRow CreateDataGridViewRow(string date, string time, string message, EventLogEntryType type, EventLogEntry entry)
        {
            Bitmap image = null;
            string level = String.Empty;
            switch (type)
            {
                case EventLogEntryType.Warning:
                    mCountWarning++;
                    if (mPresenter.WarningsVisible)
                    {
                        image = Studio.View.Panel.Log.Properties.Resources.Warning;
                        level = Melrovex.Globalization.LanguageResources.GetString("Warning");
                    }
                    break;
                case EventLogEntryType.Error:
                    mCountError++;
                    if (mPresenter.ErrorsVisible)
                    {
                        image = Studio.View.Panel.Log.Properties.Resources.CriticalError;
                        level = Melrovex.Globalization.LanguageResources.GetString("Error");
                    }
                    break;
                case EventLogEntryType.Information:
                default:
                    mCountInformation++;
                    if (mPresenter.InformationVisible)
                    {
                        image = Studio.View.Panel.Log.Properties.Resources.InfoBubble;
                        level = Melrovex.Globalization.LanguageResources.GetString("Message");
                    }
                    break;
            }

            // A null image means the level's visibility flag is off.
            if (image == null)
                return null;

            // Makes transparent the resource bitmap that the row will show.
            image.MakeTransparent();

            var row = new DataGridViewRow();
            row.CreateCells(mDataGridView);

            row.SetValues(new object[] { image, level, String.Format("{0} {1}", date, time), message });
            row.Tag = entry;

            return row;
        }

        #endregion

        #region Methods for synchronous filling Event

        /// <summary>
        /// Adds one entry straight to the grid instead of through the queue; the button counts are
        /// not refreshed here.
        /// </summary>
        public void InsertEvent(EventLogEntry entry)
        {
            DataGridViewRow row = CreateDataGridViewRow(entry);
            ShowRow(row);
        }

        /// <summary>
        /// Uses the current time, and a null Tag, so Copy and the details panel have no entry for
        /// this row.
        /// </summary>
        public void InsertEvent(string message, EventLogEntryType type)
        {
            DataGridViewRow row = CreateDataGridViewRow(DateTime.Now.ToShortDateString(), DateTime.Now.ToLongTimeString(), message, type, null);
            ShowRow(row);
        }

        #endregion

        /// <summary>
        /// Marshals to the UI thread when needed. A null row, which comes from a filtered entry,
        /// is skipped. Sorting is reapplied so a new row follows the active sort.
        /// </summary>
        private void ShowRow(DataGridViewRow row)
        {
            if ((Disposing) || (mDataGridView == null) || (row == null))
                return;

            if (mDataGridView.InvokeRequired)
            {
                object[] parameters = new object[1] { row };
                // Invoke blocks the calling thread until the UI thread has added the row.
                mDataGridView.Invoke(new Action<DataGridViewRow>(ShowRow), parameters);
            }
            else
            {
                // Rows are added only when the grid has columns.
                if (mDataGridView.ColumnCount > 0)
                    mDataGridView.Rows.Add(row);

                if (mDataGridView.SortedColumn != null)
                {
                    mDataGridView.Sort(mDataGridView.SortedColumn, (mDataGridView.SortOrder == SortOrder.Ascending) ? ListSortDirection.Ascending : ListSortDirection.Descending);
                }
            }
        }

        /// <summary>
        /// Runs on the UI thread; calls from other threads are re-sent with Invoke and wait for it.
        /// </summary>
        public void ApplyCollectedInformation()
        {
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(ApplyCollectedInformation));
                return;
            }

            lock (classLock)
            {
                // The details panel is cleared because the rows, and so the selection it showed,
                // are replaced.
                PanelDetails.ClearView();
                mDataGridView.Rows.Clear();
                // The grid ends up with exactly the queued rows; the queue is emptied so the next
                // load starts fresh.
                mDataGridView.Rows.AddRange(rows.ToArray());
                rows.Clear();
                // AddRange does not keep a sort order, so the current sort column and direction
                // are applied again.
                if (mDataGridView.SortedColumn != null)
                {
                    mDataGridView.Sort(mDataGridView.SortedColumn, (mDataGridView.SortOrder == SortOrder.Ascending) ? ListSortDirection.Ascending : ListSortDirection.Descending);
                }
            }

            // Outside the lock, but it takes classLock itself to read the counters.
            UpdateButtonsTextsLT();
        }

        /// <summary>
        /// Writes each filter button's text as count, a space and the localized label.
        /// </summary>
        private void UpdateButtonsTextsLT()
        {
            lock (classLock)
            {
                mTSBError.Text = mCountError.ToString() + " " + Melrovex.Globalization.LanguageResources.GetString("Errors");
                mTSBWarning.Text = mCountWarning.ToString() + " " + Melrovex.Globalization.LanguageResources.GetString("Warnings");
                mTSBMessage.Text = mCountInformation.ToString() + " " + Melrovex.Globalization.LanguageResources.GetString("Messages");
            }
        }

        /// <summary>
        /// Double-clicking any cell shows and activates the details panel, creating it if needed.
        /// </summary>
        private void mDataGridView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            ShowPanel(PanelDetails);
            ActivatePanel(PanelDetails);
        }

        private void OnWrapClick(object sender, EventArgs e)
        {
            SetupWrapContent(mWrapTSMI.Checked);
        }

        /// <summary>
        /// Sets wrapping on the Message column and row auto-sizing to match, then empties the grid
        /// and starts a load so rows are rebuilt under the new mode.
        /// </summary>
        private void SetupWrapContent(bool wrap)
        {
            DescriptionColumn.DefaultCellStyle.WrapMode = (wrap ? DataGridViewTriState.True : DataGridViewTriState.False);
            mDataGridView.Rows.Clear();
            mDataGridView.AutoSizeRowsMode = (wrap ? DataGridViewAutoSizeRowsMode.AllCells : DataGridViewAutoSizeRowsMode.None);
            mPresenter.StartLoadOperation();
        }

        /// <summary>
        /// Copy is enabled when the selection can move in either direction; Up and Down follow
        /// their own checks.
        /// </summary>
        private void OnSelectionChanged(object sender, EventArgs e)
        {
            mTSBCopy.Enabled = CanSelectNext || CanSelectPrevious;
            mTSBDown.Enabled = CanSelectNext;
            mTSBUp.Enabled = CanSelectPrevious;

            // The details panel shows the selected row's entry, which is null for rows without an
            // EventLogEntry in Tag.
            if (mDataGridView.SelectedRows.Count > 0)
            {
                PanelDetails.EventLogEntry = mDataGridView.SelectedRows[0].Tag as EventLogEntry;
            }
            else
            {
                PanelDetails.ClearView();
            }
        }

        #region Dispose

        /// <summary>
        /// The presenter is disposed only on an explicit Dispose, not from a finalizer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                mPresenter.Dispose();
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion
    }
}
