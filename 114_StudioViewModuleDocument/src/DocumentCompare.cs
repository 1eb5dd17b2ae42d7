/*
 * Shows a comparison report of two settings files as a grid with one row per compared setting,
 * using colour and icons to mark left-only, right-only and conflicting entries. PrepareData turns
 * each CompareInfo into a cached row. ShowData(filters) then picks from that cache the rows that
 * pass the enabled filters and replaces the grid contents with them. Toolbar menu items mirror the
 * presenter's row filters and the visibility of the nine column positions, and both sets are read
 * from and written to the application settings. Busy state and progress arrive through
 * SetViewState, which marshals to the UI thread, and mPresenter must be assigned before
 * InitializeAdditional runs.
 */
using Studio.MsgBox;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Melrovex.Controls;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Settings.Properties;
using Studio.Data.Library;
using Studio.View.Controls;
using Studio.View.Library;
using Studio.View.Library.Classes;
using Studio.Infrastructure;
using Studio.View.Module.Document.Properties;

namespace Studio.View.Module.Document
{
    using Settings = Studio.Settings.Properties.Settings;

    public partial class DocumentCompare : AbstractDocument, IDocumentCompareView
    {
        /// <summary>
        /// Placeholder for the type column of rows that get no icon; a single 16x16 bitmap is
        /// shared by every row of every instance.
        /// </summary>
        private static readonly Image EmptyImage = new Bitmap(16, 16);

        #region Variables

        /// <summary>
        /// Column positions used by every indexer in this class; UpdateColumnsButtons,
        /// ChangeLanguage and the value array in CreateItem all rely on this order, so the grid
        /// must hold at least nine columns and the array must list values in the same sequence.
        /// </summary>
        private const int TYPE_IDX = 0;
        private const int ADDRESS_IDX = 1;
        private const int GROUPNAME_IDX = 2;
        private const int F1TEXT_IDX = 3;
        private const int F1STATE_IDX = 4;
        private const int F1VALUE_IDX = 5;
        private const int F2TEXT_IDX = 6;
        private const int F2STATE_IDX = 7;
        private const int F2VALUE_IDX = 8;
        
        /// <summary>
        /// Every row built by PrepareData, unfiltered; ShowData chooses from this list each time
        /// filters change, so rows are built once per comparison and reused.
        /// </summary>
        protected List<DataGridViewRow> mListViewItemsCollection;
        /// <summary>
        /// Whether copied text starts with the report header; true unless changed.
        /// </summary>
        protected bool mHeader = true;
        protected ComparePrintDocument mPrintDocument;
        /// <summary>
        /// Holds the row filters and both file proxies and runs the load; UpdateButtons, LoadData
        /// and several handlers use it without a null check.
        /// </summary>
        protected DocumentComparePresenter mPresenter;
        /// <summary>
        /// Resource key for both the group column header and its menu item, changeable through
        /// GroupNameKey; it takes effect on the next ChangeLanguage call.
        /// </summary>
        private string mGroupNameKey = "Column";
        /// <summary>
        /// Chooses all rows rather than only the selected ones when copying; false by default, so
        /// Copy takes the selection.
        /// </summary>
        protected bool mAll;

        /// <summary>
        /// Signature matching SetViewStateLT so SetViewState can hand it to Invoke.
        /// </summary>
        private delegate void DelegateRvoidPboolPstringPbool(bool param, string message, bool theEnd);

        #endregion
      
        #region Constructor/Destructor

        public DocumentCompare()
        {
            InitializeComponent();

            // Registers the print button as an invoker of the shared print command, so its click
            // runs that command rather than a handler in this class.
            CommandManager.GetCommand("DocumentPrint").InvokerAdd(mPrintTSB);
        }
        #endregion

        #region Public/Protected methods

        /// <summary>
        /// Completes setup once the presenter exists: the row cache is created before
        /// OnFilterButtonClick calls ShowData, filter checks come from the presenter and column
        /// checks from settings, then the grid is filtered once and the filter state written back.
        /// </summary>
        protected void InitializeAdditional()
        {
            mListViewItemsCollection = new List<DataGridViewRow>();

            SuspendLayout();

            mToolStripCmds.Renderer = new RoundLessToolStripRenderer();

            mProgressPanel.SuspendLayout();
            mProgressPanel.Dock = DockStyle.Fill;
            mProgressPanel.Label = LanguageResources.GetString("Loading");
            mProgressPanel.Cancel += OnProgressCancel;
            // Replaces the designer's marquee style with blocks so values passed to SetProgress
            // show as a filling bar.
            mProgressPanel.Style = ProgressBarStyle.Blocks;
            mProgressPanel.ResumeLayout();

            mInformationLabel.LinkClicked += OnInformationLinkClicked;

            // Settings must be copied into the column menu before UpdateColumnsButtons(true)
            // applies those checks to column visibility.
            InitializeColumnFilters();
            // Pulls the presenter's filter state into the check items; OnFilterButtonClick then
            // writes the same values back, filters the rows and saves them.
            UpdateButtons(true);
            UpdateColumnsButtons(true);

            OnFilterButtonClick(this, EventArgs.Empty);

            ResumeLayout(false);

            mListView.Focus();
            // Called after filling so the copy button matches the current selection from the
            // start.
            CheckIfSomethingIsSelected();
        }

        /// <summary>
        /// Reads the nine saved column flags into the menu; they affect the grid only once
        /// UpdateColumnsButtons(true) runs.
        /// </summary>
        private void InitializeColumnFilters()
        {
            mTypeColTSMI.Checked = Settings.Default.SettingsCompareRaportColumnType;
            mAddresColTSMI.Checked = Settings.Default.SettingsCompareRaportColumnAddress;
            mGroupNameColTSMI.Checked = Settings.Default.SettingsCompareRaportColumnGroupName;
            mF1TextTSMI.Checked = Settings.Default.SettingsCompareRaportColumnFile1MenuText;
            mF1StateTSMI.Checked = Settings.Default.SettingsCompareRaportColumnFile1State;
            mF1ValueTSMI.Checked = Settings.Default.SettingsCompareRaportColumnFile1Value;
            mF2TextTSMI.Checked = Settings.Default.SettingsCompareRaportColumnFile2MenuText;
            mF2StateTSMI.Checked = Settings.Default.SettingsCompareRaportColumnFile2State;
            mF2ValueTSMI.Checked = Settings.Default.SettingsCompareRaportColumnFile2Value;
        }

        /// <summary>
        /// Link on the no-data panel: checks every row filter and pushes them to the presenter,
        /// resets a fixed column set (group column off; both state columns and the second file's
        /// text column keep their current checks) and refilters. With every filter on, any row
        /// visible on at least one side is shown again.
        /// </summary>
        private void OnInformationLinkClicked(object sender, EventArgs e)
        {
            mTSBEqual.Checked = true;
            mTSBConflict.Checked = true;
            mTSBLeftOnly.Checked = true;
            mTSBRightOnly.Checked = true;
            mTSBVisibleOnly.Checked = true;
            UpdateButtons(false);

            mTypeColTSMI.Checked = true;
            mAddresColTSMI.Checked = true;
            mGroupNameColTSMI.Checked = false;
            mF1TextTSMI.Checked = true;
            mF1ValueTSMI.Checked = true;
            mF2ValueTSMI.Checked = true;
            UpdateColumnsButtons(true);

            ShowData(mPresenter.Filters);
        }

        /// <summary>
        /// Asks the presenter to stop; if it is already idle the whole document closes, otherwise
        /// the progress label changes to an aborting notice while the work winds down.
        /// </summary>
        private void OnProgressCancel(object sender, EventArgs e)
        {
            mPresenter.CancelWork();

            if (!mPresenter.IsBusy)
            {
                Close();
            }
            else
            {
                mProgressPanel.Label = LanguageResources.GetString("Aborting") + "...";
            }
        }

        /// <summary>
        /// Runs only on the UI thread, reached through SetViewState. While disabled, the toolbar is
        /// greyed and the progress panel covers the grid with the message; theEnd pushes the bar to
        /// its maximum so a finished phase shows as full.
        /// </summary>
        private void SetViewStateLT(bool enable, string message, bool theEnd)
        {
            mToolStripCmds.Enabled = enable;

            if (enable)
            {
                mProgressPanel.Hide();
            }
            else
            {
                mProgressPanel.Show(String.IsNullOrEmpty(message) ? String.Empty : message);
                if (theEnd)
                {
                    mProgressPanel.Value = mProgressPanel.Maximum;
                }
            }

            // Forces an immediate repaint so the panel change appears even if the UI thread stays
            // busy before returning to the message loop.
            Update();
        }

        protected string GroupNameKey
        {
            get
            {
                return mGroupNameKey;
            }
            set
            {
                mGroupNameKey = value;
            }
        }

        #region IView Support

        /// <summary>
        /// Re-reads every caption from rm, except the filter button caption and the information
        /// link, which come from LanguageResources. The count in the filter button is the current
        /// grid row count, the same figure ShowData writes there.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            mViewFilterDDB.Text = String.Format("{0} ({1})", LanguageResources.GetString("ViewFilters"), mListView.Rows.Count);
            mProgressPanel.Label = rm.GetString("Loading");
            mReloadTSB.Text = rm.GetString("Compare");
            mReloadTSB.ToolTipText = rm.GetString("CompareData");
            mToolStripCmds.Text = rm.GetString("ComparerCommands");
            mTSBConflict.Text = rm.GetString("ShowNotEqualData");
            mTSBConflict.ToolTipText = rm.GetString("ShowNotEqualData");
            mTSBLeftOnly.Text = rm.GetString("ShowOnlyLeftData");
            mTSBLeftOnly.ToolTipText = rm.GetString("ShowOnlyLeftData");
            mTSBRightOnly.Text = rm.GetString("ShowOnlyRightData");
            mTSBRightOnly.ToolTipText = rm.GetString("ShowOnlyRightData");
            mTSBVisibleOnly.Text = rm.GetString("ShowHiddenCells");
            mTSBVisibleOnly.ToolTipText = rm.GetString("ShowHiddenCells");
            mTSBEqual.Text = rm.GetString("ShowEqualData");
            mTSBEqual.ToolTipText = rm.GetString("ShowEqualData");
            mPrintTSB.Text = rm.GetString("Print");

            TabText = rm.GetString("SettingsFilesComparisonReport");
            Text = TabText;

            mLabelFile1.Text = rm.GetString("File") + " 1:";
            mLabelFile2.Text = rm.GetString("File") + " 2:";
            ResetInformationLabelInfoText();
            mInformationLabel.InfoLink = LanguageResources.GetString("Filters");
            
            mCopyToClipboardButton.Text = rm.GetString("Copy");

            mFile1TSMI.Text = rm.GetString("File") + " 1";
            mF1StateTSMI.Text = string.Format("{0} 1 {1}", rm.GetString("File"), rm.GetString("State"));
            mF1TextTSMI.Text = rm.GetString("File1MenuText");
            mF1ValueTSMI.Text = rm.GetString("File1Value");

            mFile2TSMI.Text = rm.GetString("File") + " 2";
            mF2StateTSMI.Text = string.Format("{0} 2 {1}", rm.GetString("File"), rm.GetString("State"));
            mF2TextTSMI.Text = rm.GetString("File2MenuText");
            mF2ValueTSMI.Text = rm.GetString("File2Value");

            mTypeColTSMI.Text = rm.GetString("Type");
            mAddresColTSMI.Text = rm.GetString("Address");
            mGroupNameColTSMI.Text = rm.GetString(mGroupNameKey);
            mColumnsFilter.Text = rm.GetString("Columns");
            // Headers are set by position, so this guard skips them when fewer than nine columns
            // exist instead of indexing past the end.
            if (mListView.Columns.Count >= 9)
            {
                mListView.Columns[TYPE_IDX].HeaderText = rm.GetString("Type");
                mListView.Columns[ADDRESS_IDX].HeaderText = rm.GetString("Address");
                mListView.Columns[GROUPNAME_IDX].HeaderText = rm.GetString(mGroupNameKey);
                mListView.Columns[F1TEXT_IDX].HeaderText = rm.GetString("File1MenuText");
                mListView.Columns[F1STATE_IDX].HeaderText = string.Format("{0} 1 {1}", rm.GetString("File"), rm.GetString("State"));
                mListView.Columns[F1VALUE_IDX].HeaderText = rm.GetString("File1Value");
                mListView.Columns[F2TEXT_IDX].HeaderText = rm.GetString("File2MenuText");
                mListView.Columns[F2STATE_IDX].HeaderText = string.Format("{0} 2 {1}", rm.GetString("File"), rm.GetString("State"));
                mListView.Columns[F2VALUE_IDX].HeaderText = rm.GetString("File2Value");
            }
            mListView.DefaultCellStyle.Font = UIHelper.ProturaFont;
        }

        #endregion

        #endregion

        #region Private methods

        /// <summary>
        /// Copy works on the selection, so its button is enabled only while at least one row is
        /// selected.
        /// </summary>
        private void CheckIfSomethingIsSelected()
        {
            bool enable = (mListView.SelectedItems.Count > 0);
            mCopyToClipboardButton.Enabled = enable;
        }

        private void mListView_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Return:
                    break;
                // Ctrl+A selects every row; a plain A and Return fall through with no effect.
                case Keys.A:
                    if (e.Control)
                    {
                        mListView.SelectAll();
                    }
                    break;
            }
        }

        /// <summary>
        /// Hook for derived views to reformat the address column text; the default shows
        /// info.Address unchanged.
        /// </summary>
        protected virtual string FormatAddress(CompareInfo info)
        {
            return info.Address;
        }
   
        /// <summary>
        /// Rebuilds the row cache from scratch, one row per CompareInfo in enumeration order.
        /// Nothing reaches the grid until ShowData(filters) is called, and an empty collection
        /// leaves the cache empty.
        /// </summary>
        public void PrepareData(ICollection<CompareInfo> data)
        {
            mListViewItemsCollection.Clear();

            foreach (CompareInfo info in data)
            {
                mListViewItemsCollection.Add(CreateItem(info));
            }
        }

        /// <summary>
        /// Filters the cached rows, writes the kept ones to the grid, and updates the filter button
        /// count and the no-data text. Rows whose Tag holds no CompareInfo are skipped.
        /// </summary>
        public void ShowData(ICollection<IFilter> filters)
        {
            bool isFilterApplicable;
            bool anyRowApplicable = false;
            List<DataGridViewRow> lviList = new List<DataGridViewRow>();
            foreach (DataGridViewRow lvi in mListViewItemsCollection)
            {
                CompareInfo info = lvi.Tag as CompareInfo;
                if (info == null)
                {
                    continue;
                }

                // Starts false, so a row is kept only if some non-exclusive filter accepts it. An
                // exclusive filter ANDs into the running result, so it can only remove a row that
                // an earlier filter in the collection already accepted. Example: inclusive true
                // then exclusive false gives false, but exclusive first then inclusive true gives
                // true.
                isFilterApplicable = false;
                foreach (IFilter filter in filters)
                {
                    if (!filter.Enabled)
                    {
                        continue;
                    }

                    if (filter.IsExclusive)
                    {
                        isFilterApplicable &= filter.IsApplicable(info);
                    }
                    else
                    {
                        isFilterApplicable |= filter.IsApplicable(info);
                    }
                }

                // Set as soon as one row passes. If no row passes, the information label reports
                // the files as identical only when no difference was found; else it asks to reset
                // filters.
                if (isFilterApplicable)
                    anyRowApplicable = true;

                // Skips rejected rows and any row already collected, so the same row object cannot
                // be added twice.
                if (!isFilterApplicable || lviList.Contains(lvi))
                {
                    continue;
                }

                // handle non existing nodes here
                if (!info.IsVisibleA || !info.IsVisibleB)
                {
                    if (!info.IsVisibleA)
                    {
                        lvi.Cells[F1VALUE_IDX].Value = string.Format("({0})", LanguageResources.GetString("NoSuchAddress"));
                    }
                    if (!info.IsVisibleB)
                    {
                        lvi.Cells[F2VALUE_IDX].Value = string.Format("({0})", LanguageResources.GetString("NoSuchAddress"));
                    }
                }

                // A row hidden on both sides is never displayed even when the filters accept it,
                // though it still counts towards anyRowApplicable.
                if (info.IsVisibleA || info.IsVisibleB)
                {
                    lviList.Add(lvi);
                }
            }

            // The identical-settings text appears only when no row passed and
            // CheckIfAnyDifferencesFound finds no conflict, left-only or right-only row in the
            // whole cache; otherwise the label asks for the filters to be reset.
            if (!anyRowApplicable && !CheckIfAnyDifferencesFound())
            {
                mInformationLabel.InfoText = LanguageResources.GetString("TheSettingsAreIdentical");
            }
            else
            {
                ResetInformationLabelInfoText();
            }

            // Replaces the grid contents even when the list is empty; CheckDisplay then chooses
            // between the grid and the information panel.
            ShowData(lviList.ToArray());

            // The caption carries the number of kept rows, so 12 displayed rows end the caption
            // with (12).
            mViewFilterDDB.Text = string.Format("{0} ({1})", LanguageResources.GetString("ViewFilters"), lviList.Count);
            CheckDisplay();
        }

        /// <summary>
        /// Return true if any difference between the files was found
        /// </summary>
        private bool CheckIfAnyDifferencesFound()
        {
            bool isFilterApplicable;
            bool anyDiffFound = false;
            // Builds a private filter collection that ignores the user's filter choices; the loop
            // below stops at the first row any of these filters accepts, so an empty cache returns
            // false.
            ICollection<IFilter> filters = new FiltersCollection();
            // The filters take their state from the saved view settings, so they are switched on
            // here whatever the user shows.
            filters.Add(new ConflictCompareFilter(FilterTypes.Conflict.ToString(), true) { Enabled = true });
            filters.Add(new LeftOnlyCompareFilter(FilterTypes.LeftOnly.ToString(), true) { Enabled = true });
            filters.Add(new RightOnlyCompareFilter(FilterTypes.RightOnly.ToString(), true) { Enabled = true });
            foreach (DataGridViewRow lvi in mListViewItemsCollection)
            {
                CompareInfo info = lvi.Tag as CompareInfo;
                if (info == null)
                {
                    continue;
                }

                isFilterApplicable = false;
                foreach (IFilter filter in filters)
                {
                    if (!filter.Enabled)
                    {
                        continue;
                    }

                    if (filter.IsExclusive)
                    {
                        isFilterApplicable &= filter.IsApplicable(info);
                    }
                    else
                    {
                        isFilterApplicable |= filter.IsApplicable(info);
                    }
                }

                if (isFilterApplicable)
                {
                    anyDiffFound = true;
                    break;
                }
            }

            return anyDiffFound;
        }
        
        private void ResetInformationLabelInfoText()
        {
            // Default no-data text: two resource sentences, each followed by a full stop.
            this.mInformationLabel.InfoText = String.Format("{0}. {1}.",
                LanguageResources.GetString("ThereIsNoDataToDisplay"), 
                LanguageResources.GetString("PleaseResetAllFilters"));
        }

        private static bool CanFiltersDiscoverIdenticalSettingFiles(ICollection<IFilter> filters)
        {
            bool canFiltersDiscoverIdenticalSettingFiles = true;
            foreach (IFilter filter in filters)
            {
                if ((filter.Name.Equals("Conflict") && !filter.Enabled) || (!filter.Name.Equals("Conflict") && filter.Enabled))
                {
                    canFiltersDiscoverIdenticalSettingFiles = false;
                    break;
                }
            }
            return canFiltersDiscoverIdenticalSettingFiles;
        }

        /// <summary>
        /// Shows the grid only when it holds at least one row and at least one column is visible;
        /// otherwise the grid panel collapses and the information panel fills the area.
        /// noRowsVisible holds true when rows exist, and noColumnsVisible holds true when some
        /// column is visible.
        /// </summary>
        private void CheckDisplay()
        {
            bool noRowsVisible = (this.mListView.Rows.Count > 0);
            bool noColumnsVisible = false;
            foreach (DataGridViewColumn col in mListView.Columns)
            {
                if (col.Visible)
                {
                    noColumnsVisible = true;
                    break;
                }
            }
            bool shouldInfoPanelBeVisible = noRowsVisible && noColumnsVisible;
            // The two collapsed flags are always opposite, so exactly one panel stays expanded.
            this.mNoDataSplitter.Panel1Collapsed = shouldInfoPanelBeVisible;
            this.mNoDataSplitter.Panel2Collapsed = !shouldInfoPanelBeVisible;
        }

        /// <summary>
        /// Builds a bracketed three-letter code, with a dash for each set flag and H, R or F for
        /// each cleared one; visible=true, enabled=false, fpenabled=true gives "[-R-]".
        /// </summary>
        private string GetStateString(bool visible, bool enabled, bool fpenabled)
        {
            StringBuilder builder = new StringBuilder("[");
            builder.Append(visible ? "-" : "H");
            builder.Append(enabled ? "-" : "R");
            builder.Append(fpenabled ? "-" : "F");
            builder.Append("]");
            return builder.ToString();
        }

        /// <summary>
        /// Long form used for the text cell tooltip: one bracketed line per cleared flag, and empty
        /// when all three flags are set.
        /// </summary>
        private string GetDescString(bool visible, bool enabled, bool fpenabled)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(visible ? "" : "[Hidden]\n");
            builder.Append(enabled ? "" : "[Readonly]\n");
            builder.Append(fpenabled ? "" : "[Rear port readonly]\n");
            return builder.ToString();
        }

        /// <summary>
        /// Builds the value cell tooltip for a multi-value setting. Entry 0 of each list is treated
        /// as a string read backwards, one character per later entry: entry i is paired with the
        /// character at Length - i. Example: ValuesListA ["xyz", "a", "b"] for file 1 without
        /// matching labels gives the lines "a", tab, "z" and "b", tab, "y".
        /// </summary>
        protected virtual string GetTooltipForMultivalueSetting(CompareInfo info, bool isFile1Checked)
        {            
            // && binds tighter than ||, so this returns empty for a null info or when the chosen
            // file's list is null; the other file's list may still be null.
            if (info == null || isFile1Checked && info.ValuesListA == null || !isFile1Checked && info.ValuesListB == null)
            {
                return string.Empty;
            }                        

            string labelValueA = info.ValuesListA == null ? string.Empty : info.ValuesListA[0];
            // A null list gives an empty label here, but the other file's label is read only when
            // the labels match, which requires both lists to be non-null.
            string labelValueB = info.ValuesListB == null ? string.Empty : info.ValuesListB[0];

            List<string> currentFileValues = (isFile1Checked) ? info.ValuesListA : info.ValuesListB;

            StringBuilder builder = new StringBuilder();
            try
            {
                // When both lists agree after entry 0, each line shows the characters from both
                // files side by side; otherwise only the chosen file's character.
                bool isFirstLabelLastValueInCollection = CheckIfMultivalueSettingsLabelsMatch(info.ValuesListA, info.ValuesListB);

                // Entry 0 is the character source, so values start at index 1; a list with one
                // entry gives an empty tooltip.
                for (int i = 1; i < currentFileValues.Count; i++)
                {
                    //Skip empty Values except the first on from the collection
                    if (string.IsNullOrEmpty(currentFileValues[i]))
                    {
                        continue;
                    }
                    builder.AppendFormat("{0}\t", currentFileValues[i]);

                    //Write current file value plus corresponding second raported one in case if settings lables match
                    if (isFirstLabelLastValueInCollection)
                    {
                        // If a label string is shorter than the index reached, Length - i drops
                        // below zero and the resulting exception yields an empty tooltip rather
                        // than a partial one.
                        builder.AppendFormat("{0}\t{1}", labelValueA[labelValueA.Length - i], labelValueB[labelValueB.Length - i]);
                    }
                    else
                    {
                        //Write current file value
                        builder.Append(isFile1Checked ? labelValueA[labelValueA.Length - i] : labelValueB[labelValueB.Length - i]);
                    }
                    builder.AppendLine();
                }
            }
            catch
            {
                return string.Empty;
            }
            return builder.ToString();
        }

        /// <summary>
        /// True only when both lists are non-null, equally long and equal from index 1 on, ignoring
        /// case in the current culture; entry 0 is never compared, so two one-entry lists match.
        /// </summary>
        private bool CheckIfMultivalueSettingsLabelsMatch(List<string> valuesList1, List<string> valuesList2)
        {
            if (valuesList1 == null || valuesList2 == null || valuesList1.Count != valuesList2.Count)
            {
                return false;
            }

            for (int i = 1; i < valuesList1.Count; i++)
            {
                if (!valuesList1[i].Equals(valuesList2[i], StringComparison.CurrentCultureIgnoreCase))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Builds one grid row and stores info with it; ShowData and the double-click handler read
        /// the CompareInfo back from the row's Tag. The text values are trimmed, so none of them
        /// may be null.
        /// </summary>
        private DataGridViewRow CreateItem(CompareInfo info)
        {
            // Values follow the column positions: icon, address, group, then the first file's
            // text, state and value, then the second file's text, state and value, matching the
            // index constants.
            DataGridViewRow item = mListView.AddItem(new object[] {EmptyImage,
                FormatAddress(info),
                info.GroupName.Trim(),
                info.NameA.Trim(),
                GetStateString(info.IsVisibleA, info.IsEnabledA, info.IsEnabledAFP),
                info.ValueA.Trim(),
                info.NameB.Trim(),
                GetStateString(info.IsVisibleB, info.IsEnabledB, info.IsEnabledBFP),
                info.ValueB.Trim()},
                info);

            item.Cells[F1TEXT_IDX].ToolTipText = GetDescString(info.IsVisibleA, info.IsEnabledA, info.IsEnabledAFP);
            item.Cells[F2TEXT_IDX].ToolTipText = GetDescString(info.IsVisibleB, info.IsEnabledB, info.IsEnabledBFP);

            // Tooltips are built only for lists with more than one entry, because entry 0 holds no
            // value.
            if (info.ValuesListA != null && info.ValuesListA.Count > 1)
            {
                item.Cells[F1VALUE_IDX].ToolTipText = GetTooltipForMultivalueSetting(info, true);
            }
            if (info.ValuesListB != null && info.ValuesListB.Count > 1)
            {
                item.Cells[F2VALUE_IDX].ToolTipText = GetTooltipForMultivalueSetting(info, false);
            }

            // The checks run in order and the first two return early. A left-only or right-only
            // row is blue with a side icon even if it is also flagged as a conflict. A conflict
            // gets red text, the conflict icon and row error text. Anything else is grey and keeps
            // EmptyImage.
            if (info.IsOnlyOptionA)
            {
                item.DefaultCellStyle.ForeColor = Color.Blue;
                item.Cells[TYPE_IDX].Value = Resources.FillLeftHS;
                return item;
            }
            if (info.IsOnlyOptionB)
            {
                item.DefaultCellStyle.ForeColor = Color.Blue;
                item.Cells[TYPE_IDX].Value = Resources.FillRightHS;
                return item;
            }
            if (info.IsConflict)
            {
                item.ErrorText = "Conflict";
                item.DefaultCellStyle.ForeColor = Color.Red;
                item.Cells[TYPE_IDX].Value = Resources.ConflictHS;
            }
            else
            {
                item.DefaultCellStyle.ForeColor = Color.Gray;
            }

            return item;
        }

        /// <summary>
        /// Clears and refills the grid between BeginUpdate and EndUpdate; the early return for an
        /// empty array still passes through finally, so EndUpdate always follows BeginUpdate.
        /// </summary>
        private void ShowData(DataGridViewRow[] lviArray)
        {
            try
            {
                mListView.BeginUpdate();
                mListView.Items.Clear();
                if (lviArray.Length == 0)
                {
                    return;
                }

                mListView.Items.AddRange(lviArray);
            }
            finally
            {
                mListView.EndUpdate();
            }
        }

        #endregion

        #region IPrintable Members
        public System.Drawing.Printing.PrintDocument PrintDocument
        {
            get { return mPrintDocument; }
        }

        /// <summary>
        /// True while at least one row is selected in the grid.
        /// </summary>
        public bool DataSelected
        {
            get { return (mListView.SelectedItems.Count > 0); }
        }
        #endregion

        #region IPrintable Support

        /// <summary>
        /// May be called from a worker thread; Invoke blocks until SetViewStateLT has run on the UI
        /// thread, so the change is complete when this returns.
        /// </summary>
        public void SetViewState(bool enable, string message, bool theEnd)
        {
            if (InvokeRequired)
            {
                object[] args = { enable, message, theEnd };
                Invoke(new DelegateRvoidPboolPstringPbool(SetViewStateLT), args);
                return;
            }
            SetViewStateLT(enable, message, theEnd);
        }

        public void SetProgress(int current, int maximum)
        {
            mProgressPanel.Value = current;
            mProgressPanel.Maximum = maximum;
        }

        public void SetProgressMessage(string message)
        {
            mProgressPanel.Label = message;
        }

        /// <summary>
        /// With ui2logic true, the presenter's four filters are copied into the check items; with
        /// false, the checks are copied into the presenter. Either way, each item is then enabled
        /// only while one of the other three is checked, so the last checked item cannot be
        /// cleared. Example: with only Equal checked, Equal is disabled and the other three stay
        /// enabled.
        /// </summary>
        private void UpdateButtons(bool ui2logic)
        {
            if (ui2logic)
            {
                mTSBEqual.Checked = mPresenter.Filters[FilterTypes.Equal.ToString()].Enabled;
                mTSBConflict.Checked = mPresenter.Filters[FilterTypes.Conflict.ToString()].Enabled;
                mTSBLeftOnly.Checked = mPresenter.Filters[FilterTypes.LeftOnly.ToString()].Enabled;
                mTSBRightOnly.Checked = mPresenter.Filters[FilterTypes.RightOnly.ToString()].Enabled;
            }
            else
            {
                mPresenter.Filters[FilterTypes.Equal.ToString()].Enabled = mTSBEqual.Checked;
                mPresenter.Filters[FilterTypes.Conflict.ToString()].Enabled = mTSBConflict.Checked;
                mPresenter.Filters[FilterTypes.LeftOnly.ToString()].Enabled = mTSBLeftOnly.Checked;
                mPresenter.Filters[FilterTypes.RightOnly.ToString()].Enabled = mTSBRightOnly.Checked;
            }

            mTSBEqual.Enabled = mTSBConflict.Checked || mTSBLeftOnly.Checked || mTSBRightOnly.Checked;
            mTSBConflict.Enabled = mTSBEqual.Checked || mTSBLeftOnly.Checked || mTSBRightOnly.Checked;
            mTSBLeftOnly.Enabled = mTSBConflict.Checked || mTSBEqual.Checked || mTSBRightOnly.Checked;
            mTSBRightOnly.Enabled = mTSBConflict.Checked || mTSBEqual.Checked || mTSBLeftOnly.Checked;
        }

        /// <summary>
        /// Persists the four row filter checks into the in-memory settings values; nothing is
        /// written to disk here.
        /// </summary>
        private void SaveFilters()
        {
            Settings.Default.SettingsCompareRaportFilterEqual = mTSBEqual.Checked;
            Settings.Default.SettingsCompareRaportFilterNotEqual = mTSBConflict.Checked;
            Settings.Default.SettingsCompareRaportFilterLeftOnly = mTSBLeftOnly.Checked;
            Settings.Default.SettingsCompareRaportFilterRightOnly = mTSBRightOnly.Checked;
        }

        /// <summary>
        /// With ui2logic true, the menu checks set column visibility by position; with false, the
        /// current visibility is read back into the checks.
        /// </summary>
        private void UpdateColumnsButtons(bool ui2logic)
        {
            if (ui2logic)
            {
                mListView.Columns[TYPE_IDX].Visible = mTypeColTSMI.Checked;
                mListView.Columns[ADDRESS_IDX].Visible = mAddresColTSMI.Checked;
                mListView.Columns[GROUPNAME_IDX].Visible = mGroupNameColTSMI.Checked;
                mListView.Columns[F1TEXT_IDX].Visible = mF1TextTSMI.Checked;
                mListView.Columns[F1STATE_IDX].Visible = mF1StateTSMI.Checked;
                mListView.Columns[F1VALUE_IDX].Visible = mF1ValueTSMI.Checked;
                mListView.Columns[F2TEXT_IDX].Visible = mF2TextTSMI.Checked;
                mListView.Columns[F2STATE_IDX].Visible = mF2StateTSMI.Checked;
                mListView.Columns[F2VALUE_IDX].Visible = mF2ValueTSMI.Checked;
            }
            else
            {
                mTypeColTSMI.Checked = mListView.Columns[TYPE_IDX].Visible;
                mAddresColTSMI.Checked = mListView.Columns[ADDRESS_IDX].Visible;
                mGroupNameColTSMI.Checked = mListView.Columns[GROUPNAME_IDX].Visible;
                mF1TextTSMI.Checked = mListView.Columns[F1TEXT_IDX].Visible;
                mF1StateTSMI.Checked = mListView.Columns[F1STATE_IDX].Visible;
                mF1ValueTSMI.Checked = mListView.Columns[F1VALUE_IDX].Visible;
                mF2TextTSMI.Checked = mListView.Columns[F2TEXT_IDX].Visible;
                mF2StateTSMI.Checked = mListView.Columns[F2STATE_IDX].Visible;
                mF2ValueTSMI.Checked = mListView.Columns[F2VALUE_IDX].Visible;
            }
        }
        #endregion

        #region IDocumentCompareView Support
        /// <summary>
        /// Ignored while the presenter is busy. Each file's name is shown with its full path as a
        /// tooltip, and a DummyFileProxy with a UnicodeFileName shows that name for the second file
        /// instead. The proxies are stored on the presenter before its load starts, so a later
        /// reload reuses them.
        /// </summary>
        public void LoadData(IFileProxy proxyA, IFileProxy proxyB)
        {
            if (mPresenter.IsBusy)
            {
                return;
            }

            mTextBoxFile1.Text = System.IO.Path.GetFileName(proxyA.Path);
            mToolTip.SetToolTip(mTextBoxFile1, proxyA.Path);

            DummyFileProxy dummyFileProxy = proxyB as DummyFileProxy;

            if (dummyFileProxy != null && !String.IsNullOrEmpty(dummyFileProxy.UnicodeFileName))
            {
                mTextBoxFile2.Text = dummyFileProxy.UnicodeFileName;
            }
            else
            {
                mTextBoxFile2.Text = System.IO.Path.GetFileName(proxyB.Path);
            }

            mToolTip.SetToolTip(mTextBoxFile2, proxyB.Path);

            mPresenter.ProxyA = proxyA;
            mPresenter.ProxyB = proxyB;
            mPresenter.LoadData();
        }

        /// <summary>
        /// Reload path for the Compare button: does nothing while busy or before the public
        /// LoadData has set both proxies.
        /// </summary>
        private void LoadData()
        {
            if (mPresenter.IsBusy)
            {
                return;
            }

            if (mPresenter.ProxyA == null || mPresenter.ProxyB == null)
            {
                return;
            }

            mPresenter.LoadData();
        }

        /// <summary>
        /// Every grid row in display order, wrapped read-only.
        /// </summary>
        private ReadOnlyCollection<DataGridViewRow> GetData()
        {
            List<DataGridViewRow> result = new List<DataGridViewRow>();
            for (int cnt = 0; cnt < mListView.Rows.Count; cnt++)
            {
                result.Add(mListView.Rows[cnt]);
            }
            return new ReadOnlyCollection<DataGridViewRow>(result);
        }

        private ReadOnlyCollection<DataGridViewRow> GetDataSelected()
        {
            // Keyed by row index so the result follows grid order whatever order SelectedRows
            // yields; row indices are unique, so Add cannot collide.
            SortedList<int, DataGridViewRow> result = new SortedList<int, DataGridViewRow>();
            for (int cnt = 0; cnt < mListView.SelectedRows.Count; cnt++)
            {
                DataGridViewRow row = mListView.SelectedRows[cnt];
                result.Add(row.Index, row);
            }
            return new ReadOnlyCollection<DataGridViewRow>(result.Values);
        }

        /// <summary>
        /// all picks every row; otherwise only the selection, in grid order.
        /// </summary>
        public ReadOnlyCollection<DataGridViewRow> GetDataForPrint(bool all)
        {
            if (all)
            {
                return GetData();
            }

            return GetDataSelected();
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
            get
            {
                return false;
            }
        }
        #endregion

        #region Event Handlers
        /// <summary>
        /// Explicit implementation so IDocumentView.Close maps onto the form's own Close.
        /// </summary>
        void IDocumentView.Close()
        {
            Close();
        }

        /// <summary>
        /// Pushes the checks into the presenter first, because ShowData reads the presenter's
        /// filters, then refilters and saves the checks.
        /// </summary>
        private void OnFilterButtonClick(object sender, EventArgs e)
        {
            UpdateButtons(false);
            ShowData(mPresenter.Filters);
            SaveFilters();
        }

        private void OnReloadButtonClick(object sender, EventArgs e)
        {
            LoadData();
        }

        /// <summary>
        /// Report header: title, the long names of both files, and the current time written as
        /// day/month/year with two spaces before the time.
        /// </summary>
        private string GetDataHeader()
        {
            StringBuilder builder = new StringBuilder();
            string date = DateTime.Now.ToString("dd/MM/yyyy  HH:mm:ss");
            builder.AppendLine(LanguageResources.GetString("SettingsFilesComparisonReport"));
            builder.AppendLine(string.Format("{0}: {1}", LanguageResources.GetString("File1"), FileUtilities.GetLongNameForFile(mPresenter.ProxyA)));
            builder.AppendLine(string.Format("{0}: {1}", LanguageResources.GetString("File2"), FileUtilities.GetLongNameForFile(mPresenter.ProxyB)));
            builder.AppendLine(string.Format("{0}: {1}", LanguageResources.GetString("Date"), date));
            builder.AppendLine();
            return builder.ToString();
        }

        private string GetDataLegend()
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendLine(LanguageResources.GetString("AsteriskEqualsDifferentValues"));
            builder.AppendLine();
            return builder.ToString();
        }

        /// <summary>
        /// Column line for copied text: each visible column except the type column is preceded by a
        /// tab, leaving the first field empty so it lines up with the row marker from GetDataItem.
        /// </summary>
        private string GetDataColumns()
        {
            StringBuilder builder = new StringBuilder();

            foreach (DataGridViewColumn column in mListView.Columns)
            {
                if (column.Index == TYPE_IDX || !column.Visible)
                {
                    continue;
                }

                builder.Append("\t");
                builder.Append(column.HeaderText);              
            }

            builder.AppendLine();

            return builder.ToString();
        }

        /// <summary>
        /// One tab-separated line per row: "*" for a conflict and a space otherwise, then each
        /// visible cell except the type column. For example, a conflict row with only the address
        /// and both value columns visible gives "*" followed by three tab-led fields. A row without
        /// a CompareInfo gets no marker.
        /// </summary>
        private string GetDataItem(DataGridViewRow item)
        {
            StringBuilder builder = new StringBuilder();            
            CompareInfo info = item.Tag as CompareInfo;
            if (info != null)
            {
                if (info.IsConflict)
                {
                    builder.Append("*");
                }
                else
                {
                    builder.Append(" ");
                }
            }
            foreach (DataGridViewCell cell in item.Cells)
            {
                if (cell.ColumnIndex == TYPE_IDX || !mListView.Columns[cell.ColumnIndex].Visible)
                {
                    continue;
                }

                builder.Append("\t");
                builder.Append(cell.Value.ToString());
            }
            builder.AppendLine();
            return builder.ToString();
        }

        /// <summary>
        /// Assembles the optional header, the legend, the column line, then one line per chosen
        /// row; all picks every row, otherwise the selection in grid order.
        /// </summary>
        private StringBuilder GetDataForPaste(bool all, bool header)
        {
            StringBuilder builder = new StringBuilder();

            ReadOnlyCollection<DataGridViewRow> items = null;
            if (all)
            {
                items = GetData();
            }
            else
            {
                items = GetDataSelected();
            }

            if (header)
            {
                builder.Append(GetDataHeader());
            }

            builder.Append(GetDataLegend());
            builder.Append(GetDataColumns());
            foreach (DataGridViewRow item in items)
            {
                builder.Append(GetDataItem(item));
            }

            return builder;
        }

        private void OnCopyToClipboard(object sender, EventArgs e)
        {
            // Uses mAll and mHeader, so with the defaults it copies only the selected rows, headed
            // by the report header.
            ClipboardWrapper.SetText(GetDataForPaste(mAll, mHeader).ToString(), TextDataFormat.UnicodeText);
        }

        private void OnSaveAs(object sender, EventArgs e)
        {
            using (SaveFileDialog fd = new SaveFileDialog())
            {
                string ext = ".txt";
                fd.Filter = String.Format("{0} (*{1})|*{1}", LanguageResources.GetString("SettingsFilesComparisonReport"), ext);
                fd.FilterIndex = 1;
                fd.OverwritePrompt = true;
                fd.RestoreDirectory = true;
                if (fd.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    Encoding defaultEncoding = Encoding.GetEncoding(1252);
                    System.IO.StreamWriter sw;
                    try
                    {
                        sw = new System.IO.StreamWriter(fd.FileName, false, defaultEncoding);
                    }
                    catch (Exception)
                    {
                        sw = null;
                    }
                    if (sw == null)
                    {
                        StudioMessageBox.Show(LanguageResources.GetString("CannotCreateAFile"));
                        return;
                    }
                    try
                    {
                        sw.NewLine = Environment.NewLine;
                        StringBuilder builder = GetDataForPaste(mAll, mHeader);

                        sw.Write(builder.ToString());
                    }
                    catch (Exception)
                    {
                        StudioMessageBox.Show(LanguageResources.GetString("CannotSaveFile"));
                    }
                    finally
                    {
                        sw.Close();
                        sw = null;
                    }
                }
            }
        }

        #endregion

        private void mListView_SelectionChanged(object sender, EventArgs e)
        {
            CheckIfSomethingIsSelected();
        }

        /// <summary>
        /// Applies the checks to column visibility, rechecks whether the grid or the information
        /// panel shows (hiding every column brings up the panel), then saves the checks.
        /// </summary>
        private void OnColumnFilterClick(object sender, EventArgs e)
        {
            UpdateColumnsButtons(true);
            CheckDisplay();
            SaveColumnFilters();
        }

        private void SaveColumnFilters()
        {
            Settings.Default.SettingsCompareRaportColumnType = mTypeColTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnAddress = mAddresColTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnGroupName = mGroupNameColTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnFile1MenuText = mF1TextTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnFile1State = mF1StateTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnFile1Value = mF1ValueTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnFile2MenuText = mF2TextTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnFile2State = mF2StateTSMI.Checked;
            Settings.Default.SettingsCompareRaportColumnFile2Value = mF2ValueTSMI.Checked;
        }

        /// <summary>
        /// Only a double-click on a value cell of a data row opens a source file; row index -1 is
        /// the header row. The flag tells the presenter whether the first file's value was clicked.
        /// </summary>
        private void mListView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex == -1)
            {
                return;
            }
            if (e.ColumnIndex != F1VALUE_IDX && e.ColumnIndex != F2VALUE_IDX)
            {
                return;
            }
            CompareInfo info = mListView.Rows[e.RowIndex].Tag as CompareInfo;
            if (info == null)
            {
                return;
            }
            mPresenter.OpenSourceFile(e.ColumnIndex == F1VALUE_IDX, info);
        }
    }
}
