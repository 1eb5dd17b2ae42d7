/*
 * A dialog for choosing and editing DNP3 analogue input points: a read-only list of master points
 * on one side and an editable list of configured points on the other. The setting's Version
 * decides the layout. Version_1 shows read-only Min, Max and Step. Versions 2 to 5 show a Display
 * list, a scaling group column and context-menu items that set Display on every point. Each
 * configured row's Tag holds the Dnp3PointAnalogInput being edited, and editors write to it
 * directly, set mModified on real changes and then redraw the row with UpdateConfiguredPointItem.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.MsgBox;

using FW = Framework;
using TLV = Melrovex.TreeListView;
using TLV_Common = Melrovex.TLV.Tree;

using Studio.Data.Driver.Courier;


namespace Studio.View.Module.Courier.Documents.Dialogs
{
    public class DialogDNP3PointsAnalogInputs : DialogDNP3Points
    {
        private System.Windows.Forms.Label mLabelClass;
        private System.Windows.Forms.Label mLabelDeadband;
        private System.Windows.Forms.Label mLabelUnits;
        private System.Windows.Forms.Label mLabelDisplay;
        private System.Windows.Forms.TextBox mTextBoxDeadband;
        private System.Windows.Forms.TextBox mTextBoxUnits;
        private System.Windows.Forms.ListBox mListBoxDisplay;
        /// <summary>
        /// These six Min/Max/Step controls are created only for Version_1, and every later use of
        /// them sits behind a Version_1 check, so for other versions they stay null.
        /// </summary>
        private System.Windows.Forms.Label mLabelMin;
        private System.Windows.Forms.Label mLabelMax;
        private System.Windows.Forms.Label mLabelStep;
        private System.Windows.Forms.TextBox mTextBoxMin;
        private System.Windows.Forms.TextBox mTextBoxMax;
        private System.Windows.Forms.TextBox mTextBoxStep;
        /// <summary>
        /// Designer container; Dispose releases it when it is not null.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Maps a row of mListBoxDisplay to the stored Display value. Primary (row 0) gives 1,
        /// Secondary (row 1) gives 2, Normalised (row 2) gives 0.
        /// </summary>
        private int[] mDisplayToValueMap = new int[] { 1, 2, 0 };
        /// <summary>
        /// Inverse of mDisplayToValueMap, from a stored Display value to the list row. Value 0
        /// gives row 2 and value 1 gives row 0; for any row r,
        /// mDisplayToIndexMap[mDisplayToValueMap[r]] == r.
        /// </summary>
        private int[] mDisplayToIndexMap = new int[] { 2, 0, 1 };

        #region Constructors

        /// <summary>
        /// Builds the form without a setting or any points, so both lists start empty.
        /// </summary>
        public DialogDNP3PointsAnalogInputs()
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();

            // Additional InitializeComponent()
            InitializeComponentEx();

            UpdateButtons();
        }

        /// <summary>
        /// Main constructor. base(setting) runs first, so mSetting is already set when
        /// InitializeComponentEx reads its Version to choose the layout.
        /// </summary>
        public DialogDNP3PointsAnalogInputs(ACourierDNPSetting setting, List<Dnp3Point> masterPoints, List<Dnp3PointAnalogInput> configuredPoints)
            : base(setting)
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();

            // Additional InitializeComponent()
            InitializeComponentEx();

            // Master points
            mListViewMasterPoints.BeginUpdate();
            // Master points keep their order, and each row's Tag is the caller's own object; this
            // dialog never edits those rows.
            foreach (Dnp3Point p in masterPoints)
            {
                // Separator rows show no MPI but keep their description.
                ListViewItem item = new ListViewItem(p.IsSeparator ? String.Empty : p.MpiString);
                item.SubItems.Add(p.Desc);
                item.Tag = p;
                mListViewMasterPoints.Items.Add(item);
            }
            mListViewMasterPoints.EndUpdate();

            // Configured points
            mListViewConfiguredPoints.BeginUpdate();
            foreach (Dnp3PointAnalogInput p in configuredPoints)
            {
                // The CPI passed in is the number of rows already added, so the points are
                // numbered 0, 1, 2 in the caller's order.
                int cpi = mListViewConfiguredPoints.Items.Count;
                // The row is given a new Dnp3PointAnalogInput built from the caller's point, and
                // every later edit goes to that new object through the row's Tag.
                Dnp3PointAnalogInput point = new Dnp3PointAnalogInput(p);
                ListViewItem item = AddConfiguredItem(cpi, point);
                mListViewConfiguredPoints.Items.Add(item);
            }
            mListViewConfiguredPoints.EndUpdate();
            // Fills the property editors from whatever is selected now; with no selection this
            // disables them.
            UpdateConfiguredPointsControls();

            // Both lists are fully filled before these calls, so they see the complete contents.
            UpdateIndexes();
            UpdateButtons();
        }

        #endregion

        #region Event Handler Methods

        /// <summary>
        /// Handler method called to update the language.
        /// </summary>
        protected override void OnChangeLanguage(IResourceManager rm)
        {
            // The base class updates its own controls first; this override then relabels the
            // controls this dialog adds, appending a colon to each text.
            base.OnChangeLanguage(rm);
            mLabelClass.Text = String.Format("{0}:", LanguageResources.GetString("C&lassOfDataPoint"));
            mLabelDeadband.Text = String.Format("{0}:", LanguageResources.GetString("Dead&band"));
            mLabelUnits.Text = String.Format("{0}:", LanguageResources.GetString("Units"));
            mLabelDisplay.Text = String.Format("{0}:", LanguageResources.GetString("Dis&play"));
            // The Min/Max/Step labels exist only for Version_1, so they are relabelled only then.
            if (mSetting.Version == Dnp3Version.Dnp3_Version_1)
            {
                mLabelMin.Text = String.Format("{0}:", LanguageResources.GetString("Min"));
                mLabelMax.Text = String.Format("{0}:", LanguageResources.GetString("Max"));
                mLabelStep.Text = String.Format("{0}:", LanguageResources.GetString("Step"));
            }
        }

        /// <summary>
        /// Method to initialize Controls from resources.
        /// </summary>
        protected override void InitializeComponentEx()
        {
            // The base controls, including mTableLayoutPanel, mListBoxClass, both list views and
            // mSetting, must be ready before the code below uses them.
            base.InitializeComponentEx();

            // Localised strings
            string strCPI = LanguageResources.GetString("CPI");
            string strMPI = LanguageResources.GetString("MPI");
            string strDesc = LanguageResources.GetString("Description");
            string strUnits = LanguageResources.GetString("Units");
            string strClass = LanguageResources.GetString("Class");
            string strClassOfDataPoint = LanguageResources.GetString("ClassOfDataPoint");
            string strClassDisabled = LanguageResources.GetString("ClassDisabled");
            string strClass1 = LanguageResources.GetString("Class1");
            string strClass2 = LanguageResources.GetString("Class2");
            string strClass3 = LanguageResources.GetString("Class3");
            string strDeadband = LanguageResources.GetString("Deadband");
            string strScalingGroup = LanguageResources.GetString("ScalingGroup");
            string strDisplay = LanguageResources.GetString("Display");
            string strDisplayPrimary = LanguageResources.GetString("DisplayPrimary");
            string strDisplaySecondary = LanguageResources.GetString("DisplaySecondary");
            string strDisplayNormalised = LanguageResources.GetString("DisplayNormalised");
            string strMin = LanguageResources.GetString("Min");
            string strMax = LanguageResources.GetString("Max");
            string strStep = LanguageResources.GetString("Step");

            // Class, deadband, units and display controls are created for every version. The
            // Version_1 extras are created further down.
            this.mLabelClass = new System.Windows.Forms.Label();
            this.mLabelDeadband = new System.Windows.Forms.Label();
            this.mTextBoxDeadband = new System.Windows.Forms.TextBox();
            this.mLabelUnits = new System.Windows.Forms.Label();
            this.mTextBoxUnits = new System.Windows.Forms.TextBox();
            this.mLabelDisplay = new System.Windows.Forms.Label();
            this.mListBoxDisplay = new System.Windows.Forms.ListBox();

            // Tab order starts at 10: Class label 10, Class list 11, Deadband label 12, Deadband
            // box 13, Display label 14, Display list 15.
            int tabIndex = 10;
            mLabelClass.TabIndex = tabIndex++;
            mListBoxClass.TabIndex = tabIndex++;
            mLabelDeadband.TabIndex = tabIndex++;
            mTextBoxDeadband.TabIndex = tabIndex++;
            mLabelDisplay.TabIndex = tabIndex++;
            mListBoxDisplay.TabIndex = tabIndex++;

            // Min/Max/Step controls are made only for Version_1, which is why every later use is
            // behind a Version_1 check.
            if (mSetting.Version == Dnp3Version.Dnp3_Version_1)
            {
                mLabelMin = new System.Windows.Forms.Label();
                mLabelMax = new System.Windows.Forms.Label();
                mLabelStep = new System.Windows.Forms.Label();
                mTextBoxMin = new System.Windows.Forms.TextBox();
                mTextBoxMax = new System.Windows.Forms.TextBox();
                mTextBoxStep = new System.Windows.Forms.TextBox();
            }

            // Layout of the form and table stays suspended while controls are added, and it is
            // resumed at the end of this method.
            this.SuspendLayout();
            mTableLayoutPanel.SuspendLayout();

            // 
            // mLabelClass
            // 
            mLabelClass.Text = strClassOfDataPoint + ":";
            mLabelClass.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            mLabelClass.AutoSize = true;
            mLabelClass.TabIndex = 10;

            // 
            // mLabelDeadband
            // 
            mLabelDeadband.Text = strDeadband + ":";
            mLabelDeadband.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            mLabelDeadband.AutoSize = true;
            mLabelDeadband.TabIndex = 12;

            // 
            // mLabelUnits
            // 
            mLabelUnits.Text = strUnits + ":";
            mLabelUnits.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            mLabelUnits.AutoSize = true;

            // 
            // mLabelDisplay
            // 
            mLabelDisplay.Text = strDisplay + ":";
            mLabelDisplay.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            mLabelDisplay.AutoSize = true;

            // 
            // mListBoxClass
            // 
            mListBoxClass.SelectedIndexChanged += new System.EventHandler(mListBoxClass_SelectedIndexChanged);

            // 
            // mTextBoxDeadband
            // 
            mTextBoxDeadband.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            // Validating may replace bad text with 0, and Validated then stores the parsed value
            // in the point. This order means the point only gets text that has already been
            // checked.
            mTextBoxDeadband.Validating += new CancelEventHandler(this.mTextBoxDeadband_Validating);
            mTextBoxDeadband.Validated += new EventHandler(this.mTextBoxDeadband_Validated);
            mTextBoxDeadband.BackColor = System.Drawing.SystemColors.Window;

            // 
            // mTextBoxUnits
            // 
            mTextBoxUnits.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            // The units box is read-only, borderless and skipped by Tab, so it looks like a label
            // while still allowing text to be copied.
            mTextBoxUnits.ReadOnly = true;
            mTextBoxUnits.BorderStyle = System.Windows.Forms.BorderStyle.None;
            mTextBoxUnits.BackColor = System.Drawing.SystemColors.Window;
            mTextBoxUnits.TabStop = false;

            //
            // mListBoxDisplay
            //
            mListBoxDisplay.SelectedIndexChanged += new System.EventHandler(mListBoxDisplay_SelectedIndexChanged);

            //
            // mListViewMasterPoints
            //
            mListViewMasterPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(mListViewMasterPoints_ItemSelectionChanged);

            //
            // mListViewConfiguredPoints
            //
            mListViewConfiguredPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(mListViewConfiguredPoints_ItemSelectionChanged);

            // For Version_1 the Display list is created and filled but hidden and never placed in
            // the table, and its label is disabled.
            if (mSetting.Version == Dnp3Version.Dnp3_Version_1)
            {
                mLabelDisplay.Enabled = false;
                mListBoxDisplay.Visible = false;

                // 
                // mLabelMin
                // 
                mLabelMin.Text = strMin + ":";
                mLabelMin.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
                mLabelMin.AutoSize = true;

                // 
                // mLabelMax
                // 
                mLabelMax.Text = strMax + ":";
                mLabelMax.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
                mLabelMax.AutoSize = true;

                // 
                // mLabelStep
                // 
                mLabelStep.Text = strStep + ":";
                mLabelStep.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
                mLabelStep.AutoSize = true;

                // 
                // mTextBoxMin
                // 
                mTextBoxMin.ReadOnly = true;
                mTextBoxMin.BorderStyle = System.Windows.Forms.BorderStyle.None;
                mTextBoxMin.BackColor = System.Drawing.SystemColors.Window;
                mTextBoxMin.TabStop = false;

                // 
                // mTextBoxMax
                // 
                mTextBoxMax.ReadOnly = true;
                mTextBoxMax.BorderStyle = System.Windows.Forms.BorderStyle.None;
                mTextBoxMax.BackColor = System.Drawing.SystemColors.Window;
                mTextBoxMax.TabStop = false;

                // 
                // mTextBoxStep
                // 
                mTextBoxStep.ReadOnly = true;
                mTextBoxStep.BorderStyle = System.Windows.Forms.BorderStyle.None;
                mTextBoxStep.BackColor = System.Drawing.SystemColors.Window;
                mTextBoxStep.TabStop = false;
            }

            // Arguments are (control, column, row). Labels go in row 11 and their values in row
            // 12, in columns 5 (class), 6 (deadband) and 7 (units).
            this.mTableLayoutPanel.Controls.Add(this.mLabelClass, 5, 11);
            this.mTableLayoutPanel.Controls.Add(this.mLabelDeadband, 6, 11);
            this.mTableLayoutPanel.Controls.Add(this.mTextBoxDeadband, 6, 12);
            this.mTableLayoutPanel.Controls.Add(this.mLabelUnits, 7, 11);
            this.mTableLayoutPanel.Controls.Add(this.mTextBoxUnits, 7, 12);
            
            // Version-specific fields fill the columns after units: Min/Max/Step in columns 8 to
            // 10 for Version_1, or Display in column 8 for versions 2 to 5.
            switch(mSetting.Version)
            {
                case Dnp3Version.Dnp3_Version_1:
                {
                    mTableLayoutPanel.Controls.Add(this.mLabelMin, 8, 11);
                    mTableLayoutPanel.Controls.Add(this.mTextBoxMin, 8, 12);
                    mTableLayoutPanel.Controls.Add(this.mLabelMax, 9, 11);
                    mTableLayoutPanel.Controls.Add(this.mTextBoxMax, 9, 12);
                    mTableLayoutPanel.Controls.Add(this.mLabelStep, 10, 11);
                    mTableLayoutPanel.Controls.Add(this.mTextBoxStep, 10, 12);
                    break;
                }

                case Dnp3Version.Dnp3_Version_2:
                case Dnp3Version.Dnp3_Version_3:
                case Dnp3Version.Dnp3_Version_4:
                case Dnp3Version.Dnp3_Version_5:
                {
                    this.mTableLayoutPanel.Controls.Add(this.mLabelDisplay, 8, 11);
                    this.mTableLayoutPanel.Controls.Add(this.mListBoxDisplay, 8, 12);
                    break;
                }
            }

            // 
            // mListBoxDisplay
            // 
            this.mListBoxDisplay.SuspendLayout();
            // The three entries must stay in the row order that mDisplayToValueMap and
            // mDisplayToIndexMap expect: Primary, Secondary, Normalised.
            this.mListBoxDisplay.BeginUpdate();
            this.mListBoxDisplay.Items.Add(strDisplayPrimary);
            this.mListBoxDisplay.Items.Add(strDisplaySecondary);
            this.mListBoxDisplay.Items.Add(strDisplayNormalised);
            // PreferredHeight makes the box tall enough to show all three entries.
            mListBoxDisplay.Height = mListBoxDisplay.PreferredHeight;
            this.mListBoxDisplay.EndUpdate();
            this.mListBoxDisplay.ResumeLayout();

            // 
            // mListViewMasterPoints
            // 
            mListViewMasterPoints.SuspendLayout();
            // In ListView a width of -2 sizes the column to fit its header text.
            mListViewMasterPoints.Columns.Add(strMPI, 40);
            mListViewMasterPoints.Columns.Add(strDesc, -2);
            mListViewMasterPoints.ResumeLayout();

            // 
            // mListViewConfiguredPoints
            // 
            mListViewConfiguredPoints.SuspendLayout();
            // Column order here must match the SubItems indices used in AddConfiguredItem and
            // UpdateConfiguredPointItem: 0 CPI, 1 MPI, 2 description, 3 units, 4 class, 5
            // deadband, then 6 onward by version.
            mListViewConfiguredPoints.Columns.Add(strCPI, 40);
            mListViewConfiguredPoints.Columns.Add(strMPI, 40);
            mListViewConfiguredPoints.Columns.Add(strDesc, -2);
            mListViewConfiguredPoints.Columns.Add(strUnits, -2);
            mListViewConfiguredPoints.Columns.Add(strClass, -2);
            mListViewConfiguredPoints.Columns.Add(strDeadband, -2);
            switch(mSetting.Version)
            {
                case Dnp3Version.Dnp3_Version_1:
                {
                    mListViewConfiguredPoints.Columns.Add(strMin, -2);
                    mListViewConfiguredPoints.Columns.Add(strMax, -2);
                    mListViewConfiguredPoints.Columns.Add(strStep, -2);
                    break;
                }

                case Dnp3Version.Dnp3_Version_2:
                case Dnp3Version.Dnp3_Version_3:
                case Dnp3Version.Dnp3_Version_4:
                case Dnp3Version.Dnp3_Version_5:
                {
                    mListViewConfiguredPoints.Columns.Add(strScalingGroup, -2);
                    mListViewConfiguredPoints.Columns.Add(strDisplay, -2);
                    break;
                }
            }
            mListViewConfiguredPoints.ResumeLayout();

            this.mTableLayoutPanel.ResumeLayout();
            this.mTableLayoutPanel.PerformLayout();
            this.ResumeLayout();

            // The menu is built last, after the version layout is in place.
            InitializeMenuEx();
        }

        /// <summary>
        /// Builds the shared context menu with InitializeMenu, then for versions 2 to 5 adds a
        /// separator and three items that set Display on every configured point.
        /// </summary>
        protected void InitializeMenuEx()
        {
            InitializeMenu();

            // Version_1 has no Display setting, so it gets no extra menu items.
            switch(mSetting.Version)
            {
                case Dnp3Version.Dnp3_Version_1:
                {
                    break;
                }

                case Dnp3Version.Dnp3_Version_2:
                case Dnp3Version.Dnp3_Version_3:
                case Dnp3Version.Dnp3_Version_4:
                case Dnp3Version.Dnp3_Version_5:
                {
                    String strSetAllToPrimaryScaling = LanguageResources.GetString("SetAllToPrimaryScaling");
                    String strSetAllToSecondaryScaling = LanguageResources.GetString("SetAllToSecondaryScaling");
                    String strSetAllToNormalisedScaling = LanguageResources.GetString("SetAllToNormalisedScaling");

                    mContextMenuStrip.Items.Add(new ToolStripSeparator());
                    mContextMenuStrip.Items.Add(
                                strSetAllToPrimaryScaling,
                                null,
                                new EventHandler(this.SetAllToPrimaryScaling));
                    mContextMenuStrip.Items.Add(
                                strSetAllToSecondaryScaling,
                                null,
                                new EventHandler(this.SetAllToSecondaryScaling));
                    mContextMenuStrip.Items.Add(
                                strSetAllToNormalisedScaling,
                                null,
                                new EventHandler(this.SetAllToNormalisedScaling));
                    break;
                }
            }
        }

        /// <summary>
        /// Each menu handler passes a Display list row (0 Primary, 1 Secondary, 2 Normalised), not
        /// a stored value; SetDisplayForAll maps it.
        /// </summary>
        protected void SetAllToPrimaryScaling(Object sender, EventArgs e)
        {
            SetDisplayForAll(0);
        }

        protected void SetAllToSecondaryScaling(Object sender, EventArgs e)
        {
            SetDisplayForAll(1);
        }

        protected void SetAllToNormalisedScaling(Object sender, EventArgs e)
        {
            SetDisplayForAll(2);
        }


        /// <summary>
        /// Asks for confirmation and then sets Display on every configured row. nSel is a Display
        /// list row; callers pass only 0, 1 or 2.
        /// </summary>
        protected void SetDisplayForAll(int nSel)
        {
            String strConfirmAction = LanguageResources.GetString("ConfirmAction");
            String strMsgInfo = "";

            switch (nSel)
            {
                case 0:
                    strMsgInfo = LanguageResources.GetString("SetAllToPrimaryScaling");
                    break;
                case 1:
                    strMsgInfo = LanguageResources.GetString("SetAllToSecondaryScaling");
                    break;
                case 2:
                    strMsgInfo = LanguageResources.GetString("SetAllToNormalisedScaling");
                    break;
                default:
                    break;
            }
                    
            // The prompt is the "ConfirmAction" text followed by the chosen action's name in
            // quotes and a question mark.
            String strMsg = String.Format("{0} \"{1}\"?", strConfirmAction, strMsgInfo);

            // Only an explicit No stops the change; any other result continues.
            if (StudioMessageBox.Show(this, strMsg, strConfirmAction, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
            {
                return;
            }

            // Shows a wait cursor during the loop; the saved cursor is put back once the list view
            // update ends.
            Cursor crsCurrent = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;

            // Converts the list row to the stored value, for example row 2 (Normalised) gives
            // value 0.
            int nDisplayValue = mDisplayToValueMap[nSel];

            //
            // Configured points
            //
            mListViewConfiguredPoints.BeginUpdate();
            // Every row is updated, separators included; UpdateConfiguredPointItem blanks the
            // Display column for separators.
            foreach (ListViewItem item in mListViewConfiguredPoints.Items)
            {
                Dnp3PointAnalogInput point = item.Tag as Dnp3PointAnalogInput;
                // mModified is set only when some point actually changes, so choosing the value
                // every point already has leaves the dialog unmodified.
                if (point.Display != nDisplayValue)
                {
                    point.Display = nDisplayValue;
                    this.mModified = true;
                }
                UpdateConfiguredPointItem(item);
            }

            // Following AutoResizeColumn call is required for the columns to be displayed with the correct widths
            // & to allow subsequent subcommands to auto-size the columns
            mListViewConfiguredPoints.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);

            mListViewConfiguredPoints.EndUpdate();

            Cursor.Current = crsCurrent;

            // Refreshes the editors so the Display list shows the selected point's new value.
            UpdateConfiguredPointsControls();
        }

        /// <summary>
        /// Builds a configured-points row in the column order set up in InitializeComponentEx, with
        /// the point as its Tag. A point that is not already a Dnp3PointAnalogInput is first turned
        /// into one by mSetting.CreatePoint with the given CPI, and the method then calls itself
        /// with the result.
        /// </summary>
        protected override ListViewItem AddConfiguredItem(int cpi, Dnp3Point p)
        {
            // A new NumberFormatInfo is culture-independent; with "." as the decimal separator,
            // Min, Max and Step show as "2.5" whatever the user's regional settings.
            NumberFormatInfo ni = new NumberFormatInfo();
            ni.NumberDecimalSeparator = ".";

            ListViewItem item = new ListViewItem();
            Dnp3PointAnalogInput point = p as Dnp3PointAnalogInput;

            // Separator rows keep their CPI and description, but their MPI, units, class,
            // deadband, scaling group and display are blank.
            if (point != null)
            {
                item.Text = point.CpiString;
                item.SubItems.Add(point.IsSeparator ? String.Empty : point.MpiString);
                item.SubItems.Add(point.Desc);
                item.SubItems.Add(point.IsSeparator ? String.Empty : point.Unit);
                item.SubItems.Add(point.IsSeparator ? String.Empty : point.ClassString);
                item.SubItems.Add(point.IsSeparator ? String.Empty : point.DeadbandString);

                switch (mSetting.Version)
                {
                    case Dnp3Version.Dnp3_Version_1:
                    {
                        // For Version_1, Min, Max and Step are written for separator rows as well.
                        item.SubItems.Add(point.Min.ToString(ni));
                        item.SubItems.Add(point.Max.ToString(ni));
                        item.SubItems.Add(point.Step.ToString(ni));
                        break;
                    }

                    case Dnp3Version.Dnp3_Version_2:
                    case Dnp3Version.Dnp3_Version_3:
                    case Dnp3Version.Dnp3_Version_4:
                    case Dnp3Version.Dnp3_Version_5:
                    {
                        item.SubItems.Add(point.IsSeparator ? String.Empty : point.ScalingGroup);
                        item.SubItems.Add(point.IsSeparator ? String.Empty : point.DisplayString);
                        break;
                    }

                    default:
                        break;
                }
                
                item.Tag = point;
            }
            else
            {
                // The recursive call receives a Dnp3PointAnalogInput and therefore takes the
                // branch above.
                p = mSetting.CreatePoint(p, cpi);
                point = p as Dnp3PointAnalogInput;
                item = AddConfiguredItem(cpi, point);
            }
            return item;
        }

        /// <summary>
        /// Select an item in the "master points" list view, e.t.c.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mListViewMasterPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // Master selection only affects which buttons are available.
            UpdateButtons();
        }

        /// <summary>
        /// Select an item in the "configured points" list view, e.t.c.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mListViewConfiguredPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            // Fills the editors from the newly selected configured point before the button state
            // is worked out.
            UpdateConfiguredPointsControls();
            UpdateButtons();
        }

        /// <summary>
        /// Select an item in the the Class list, e.t.c.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mListBoxClass_SelectedIndexChanged(object sender, EventArgs e)
        {
            // When UpdateConfiguredPointsControls clears the class list for a separator, this
            // handler runs with -1 and returns without touching any point.
            int newClassSelIndex = mListBoxClass.SelectedIndex;

            if (newClassSelIndex == -1)
            {
                return;
            }

            // Only the first selected configured row is edited.
            if (mListViewConfiguredPoints.SelectedItems.Count > 0)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];

                // The Version_1 class list starts at class 1, so row 0 means Class 1; in versions
                // 2 to 5 the row is the class value itself. This matches the Class-1 and Class
                // mapping in UpdateConfiguredPointsControls.
                if (mSetting.Version == Dnp3Version.Dnp3_Version_1)
                {
                    newClassSelIndex++;
                }

                Dnp3PointAnalogInput point = item.Tag as Dnp3PointAnalogInput;
                // Setting SelectedIndex in code also runs this handler, so the comparison keeps a
                // plain refresh of the editors from marking the dialog modified.
                if (point.Class != newClassSelIndex)
                {
                    point.Class = newClassSelIndex;
                    this.mModified = true;
                }
                UpdateConfiguredPointItem(item);
            }
        }

        /// <summary>
        /// Select an item in the the Display list
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void mListBoxDisplay_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Like the class handler, a cleared selection (-1) is ignored.
            int newDisplayIndex = mListBoxDisplay.SelectedIndex;

            if (newDisplayIndex == -1)
            {
                return;
            }

            // Converts the list row to the stored value, for example Secondary (row 1) gives 2.
            int newDisplaySelIndex = this.mDisplayToValueMap[newDisplayIndex];

            if (mListViewConfiguredPoints.SelectedItems.Count > 0)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];
                Dnp3PointAnalogInput point = item.Tag as Dnp3PointAnalogInput;

                // When the editors are refreshed, row mDisplayToIndexMap[Display] maps back to the
                // same Display, so no change is recorded.
                if (point.Display != newDisplaySelIndex)
                {
                    point.Display = newDisplaySelIndex;
                    // The point is passed to mSetting.UpdatePoint before the deadband text box is
                    // read back from it.
                    mSetting.UpdatePoint(point);
                    // The deadband text box is reloaded from the point after UpdatePoint, so it
                    // shows the point's deadband as it now stands.
                    mTextBoxDeadband.Text = point.DeadbandString;
                    this.mModified = true;
                }
                UpdateConfiguredPointItem(item);
            }
        }
        
        /// <summary>
        /// Handler method called after deadband text box has been validated.
        /// </summary>
        private void mTextBoxDeadband_Validated(object sender, EventArgs e)
        {
            // Update controls and Schema after validate, else other event are triggered.
            UpdateDeadband();
        }
        
        /// <summary>
        /// Handler method called when deadband text box is validating.
        /// </summary>
        private void mTextBoxDeadband_Validating(object sender, CancelEventArgs e)
        {
            // With no configured row selected, any text passes and nothing is reset.
            if (mListViewConfiguredPoints.SelectedItems.Count > 0)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];
                Dnp3PointAnalogInput point = item.Tag as Dnp3PointAnalogInput;
                // Text that is not a number, overflows a float, or lies outside the point's [Min,
                // Max] range is replaced below.
                if (!ValidDeadband(point))
                {
                    NumberFormatInfo ni = new NumberFormatInfo();
                    ni.NumberDecimalSeparator = ".";
                    // Validation is not cancelled. The text becomes 0 written with a "."
                    // separator, and Validated then stores that 0 in the point.
                    float deadband = 0.0F;
                    mTextBoxDeadband.Text = deadband.ToString(ni);
                }
            }
        }
        #endregion
        
        #region Other Methods

        /// <summary>
        /// Updates the representation of a point in the configured points list view.
        /// </summary>
        /// <param name="item">List item to update.</param>
        protected override void UpdateConfiguredPointItem(ListViewItem item)
        {
            // Rewrites the text of an existing row from its Tag point. SubItems[0] (the CPI) is
            // left as it is, and indices 1 onward follow the column order set up in
            // InitializeComponentEx.
            Dnp3PointAnalogInput point = item.Tag as Dnp3PointAnalogInput;

            NumberFormatInfo ni = new NumberFormatInfo();
            ni.NumberDecimalSeparator = ".";

            // Separators get the same blanking here as in AddConfiguredItem, so a redrawn row
            // looks the same as a newly added one.
            item.SubItems[1].Text = point.IsSeparator ? String.Empty : point.MpiString;
            item.SubItems[2].Text = point.Desc;
            item.SubItems[3].Text = point.IsSeparator ? String.Empty : point.Unit;
            item.SubItems[4].Text = point.IsSeparator ? String.Empty : point.ClassString;
            item.SubItems[5].Text = point.IsSeparator ? String.Empty : point.DeadbandString;

            // Version_1 rows have nine cells (indices 0 to 8) and versions 2 to 5 have eight (0 to
            // 7); each branch writes only the cells its version created.
            switch (mSetting.Version)
            {
                case Dnp3Version.Dnp3_Version_1:
                {
                    item.SubItems[6].Text = point.Min.ToString(ni);
                    item.SubItems[7].Text = point.Max.ToString(ni);
                    item.SubItems[8].Text = point.Step.ToString(ni);
                    break;
                }
                case Dnp3Version.Dnp3_Version_2:
                case Dnp3Version.Dnp3_Version_3:
                case Dnp3Version.Dnp3_Version_4:
                case Dnp3Version.Dnp3_Version_5:
                {
                    item.SubItems[6].Text = point.IsSeparator ? String.Empty : point.ScalingGroup;
                    item.SubItems[7].Text = point.IsSeparator ? String.Empty : point.DisplayString;
                    break;
                }
            }
        }

        /// <summary>
        /// Shows the properties of the selected configured point.
        /// </summary>
        protected override void UpdateConfiguredPointsControls()
        {
            // Loads the first selected configured point into the editors and turns them on. With
            // no selection the editors are disabled and their contents left as they are. A
            // separator has its editors cleared and disabled.
            bool bIsSeparator = false;
            // bEnabled first means "a row is selected" and is then turned off for separators.
            bool bEnabled = mListViewConfiguredPoints.SelectedItems.Count > 0;

            if(bEnabled)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];

                NumberFormatInfo ni = new NumberFormatInfo();
                ni.NumberDecimalSeparator = ".";

                Dnp3PointAnalogInput point = item.Tag as Dnp3PointAnalogInput;

                // Setting SelectedIndex below runs the Class and Display change handlers, which
                // write back only values that differ from the point.
                if (!point.IsSeparator)
                {
                    switch (mSetting.Version)
                    {
                        case Dnp3Version.Dnp3_Version_1:
                        {
                            // Version_1 class values start at 1, so Class 1 selects row 0.
                            mListBoxClass.SelectedIndex = point.Class-1;
                            break;
                        }
                        case Dnp3Version.Dnp3_Version_2:
                        case Dnp3Version.Dnp3_Version_3:
                        case Dnp3Version.Dnp3_Version_4:
                        case Dnp3Version.Dnp3_Version_5:
                        {
                            // In versions 2 to 5 the class value is the row itself, for example
                            // Class 0 selects row 0.
                            mListBoxClass.SelectedIndex = point.Class;
                            break;
                        }
                    }

                    mTextBoxDeadband.Text = point.DeadbandString;
                    mTextBoxUnits.Text = point.Unit;

                    switch (mSetting.Version)
                    {
                        case Dnp3Version.Dnp3_Version_1:
                        {
                            mTextBoxMin.Text = point.Min.ToString(ni);
                            mTextBoxMax.Text = point.Max.ToString(ni);
                            mTextBoxStep.Text = point.Step.ToString(ni);
                            break;
                        }
                        case Dnp3Version.Dnp3_Version_2:
                        case Dnp3Version.Dnp3_Version_3:
                        case Dnp3Version.Dnp3_Version_4:
                        case Dnp3Version.Dnp3_Version_5:
                        {
                            // Maps the stored value to a row, for example Display 0 (Normalised)
                            // selects row 2.
                            mListBoxDisplay.SelectedIndex = mDisplayToIndexMap[point.Display];
                            break;
                        }
                    }
                }
                else
                {
                    bIsSeparator = true;
                }
            }

            if (bIsSeparator)
            {
                bEnabled = false;

                // Clearing the class selection sends -1 to the class handler, which ignores it, so
                // the separator point is not changed.
                mListBoxClass.ClearSelected();

                mTextBoxDeadband.Text = "";
                mTextBoxUnits.Text = "";

                switch (mSetting.Version)
                {
                    case Dnp3Version.Dnp3_Version_1:
                    {
                        mTextBoxMin.Text = "";
                        mTextBoxMax.Text = "";
                        mTextBoxStep.Text = "";
                        break;
                    }
                    case Dnp3Version.Dnp3_Version_2:
                    case Dnp3Version.Dnp3_Version_3:
                    case Dnp3Version.Dnp3_Version_4:
                    case Dnp3Version.Dnp3_Version_5:
                    {
                        mListBoxDisplay.ClearSelected();
                        break;
                    }
                }                
            }

            // Runs in every case, so the editors' enabled state always matches the current
            // selection.
            EnableConfiguredPointsControls(bEnabled);
        }

        /// <summary>
        /// Enables or disables the controls that relate to the configured analogue input points.
        /// </summary>
        /// <param name="enabled">Indication of the required enabled state.</param>
        private void EnableConfiguredPointsControls(bool enabled)
        {
            // The units and Min/Max/Step boxes are read-only, so enabling them only changes how
            // they look. Class, deadband and Display are the fields that can actually be edited.
            mListBoxClass.Enabled = enabled;
            mTextBoxDeadband.Enabled = enabled;
            mTextBoxUnits.Enabled = enabled;

            switch(mSetting.Version)
            {
                case Dnp3Version.Dnp3_Version_1:
                {
                    mTextBoxMin.Enabled = enabled;
                    mTextBoxMax.Enabled = enabled;
                    mTextBoxStep.Enabled = enabled;
                    break;
                }
                case Dnp3Version.Dnp3_Version_2:
                case Dnp3Version.Dnp3_Version_3:
                case Dnp3Version.Dnp3_Version_4:
                case Dnp3Version.Dnp3_Version_5:
                {
                    mListBoxDisplay.Enabled = enabled;
                    break;
                }
            }

            // The deadband box shows a 3D border only while it can be edited, and otherwise looks
            // like the borderless read-only fields.
            if (enabled)
            {
                mTextBoxDeadband.BorderStyle = BorderStyle.Fixed3D;
            }
            else
            {
                mTextBoxDeadband.BorderStyle = BorderStyle.None;
            }
        }

        /// <summary>
        /// Checks that the text contents of the deadband text box are a valid and between the permissible range.
        /// </summary>
        /// <param name="point">Point containing the permissible range.</param>
        /// <returns>Indication of whether the text box contains a valid deadband.</returns>
        private bool ValidDeadband(Dnp3PointAnalogInput point)
        {
            // Starts as valid and is turned off by a parse failure or a value outside the range.
            bool valid = true;

            NumberFormatInfo ni = new NumberFormatInfo();
            ni.NumberDecimalSeparator = ".";

            try
            {
                // Uses the fixed "." separator, so "1.5" is accepted under any culture. An empty
                // or non-numeric text throws FormatException and is caught below.
                float deadband = Convert.ToSingle(mTextBoxDeadband.Text, ni);

                // Both range ends are inclusive: with Min 0 and Max 100, both 0 and 100 are
                // accepted but 100.5 is not.
                if ((deadband < point.Min) || (deadband > point.Max))
                {
                    valid = false;
                }
            }
            catch (FormatException)
            {
                // Unparsable text counts as invalid, so the Validating handler resets it to 0.
                valid = false;
            }
            catch (OverflowException)
            {
                valid = false;
            }

            return valid;
        }

        /// <summary>
        /// Updates the deadband text box and configured point representation with the new deadband.
        /// </summary>
        private void UpdateDeadband()
        {
            // Runs after validation. The text has normally been checked or reset by then, but the
            // parse is still guarded.
            if (mListViewConfiguredPoints.SelectedItems.Count > 0)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];

                Dnp3PointAnalogInput point = item.Tag as Dnp3PointAnalogInput;

                try
                {
                    NumberFormatInfo ni = new NumberFormatInfo();
                    ni.NumberDecimalSeparator = ".";

                    // Unlike ValidDeadband, this parse does not check the range; the value is only
                    // taken from the text.
                    float deadband = Convert.ToSingle(mTextBoxDeadband.Text, ni);

                    // The point and mModified change only when the value really differs, so
                    // leaving the box with an unchanged value does not mark the dialog modified.
                    if (point.Deadband != deadband)
                    {
                        point.Deadband = deadband;
                        this.mModified = true;
                    }
                }
                catch (FormatException)
                {
                }
                catch (OverflowException)
                {
                }

                // The row is redrawn even when parsing failed, which puts the stored deadband back
                // in the row.
                UpdateConfiguredPointItem(item);
            }
        }
        #endregion


        #region Windows Form Designer generated code
        /// <summary>
        /// Releases the designer container, if one was created, before the base dialog disposes the
        /// rest.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
		
        /// <summary>
        /// Sets the form's size, scaling and title, then moves mPanelTop and then mPanelMain to
        /// z-order index 0, so mPanelMain ends up at the front.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // DialogDNP3PointsAnalogInputs
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(944, 576);
            this.Name = "DialogDNP3PointsAnalogInputs";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "Analogue Inputs";
            this.Controls.SetChildIndex(this.mPanelTop, 0);
            this.Controls.SetChildIndex(this.mPanelMain, 0);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
