/*
 * Two dialogs for mapping DNP3 master points onto configured binary input and binary output
 * points, built on the shared DialogDNP3Points base, which supplies the list views, the class list
 * box, the setting and the modified flag. Each constructor builds the controls first. It then
 * fills the master list from masterPoints and the configured list with new point objects built
 * from configuredPoints, and finally refreshes indexes and buttons. In the binary input dialog,
 * master points flagged Unfitted are drawn gray and italic, and their MPIs mark matching
 * configured points the same way; the user can hide them from the master list or delete them from
 * the configuration. Binary inputs also carry a class that the list box edits, and the index
 * mapping depends on the protocol version.
 */
using Melrovex.Globalization;
using Studio.Data.Driver.Courier;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.Courier.Documents.Dialogs
{
    /// <summary>
    /// Binary input variant: adds a class column edited through the base class list box, an
    /// optional Source column for the newer protocol versions, and the controls for hiding and
    /// removing unfitted points.
    /// </summary>
    public class DialogDNP3PointsBinInputs : DialogDNP3Points
    {
        private Label mLabelClass;
        private CheckBox mCheckBoxHideUnfitted;
        private Button mButtonRemoveUnfitted;

        /// <summary>
        /// Master list items whose point is Unfitted, kept here so they can be put back after the
        /// hide check box removes them from the list.
        /// </summary>
        private List<ListViewItem> mUnfittedPoints;
        /// <summary>
        /// MPI values of the unfitted master points; a configured point whose Mpi is in this list
        /// is flagged Unfitted on load.
        /// </summary>
        private List<int> mUnfittedIndexes;

        #region IDE Designed Code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Parameterless path: builds the controls and button states but loads no points and leaves
        /// both unfitted lists null.
        /// </summary>
        public DialogDNP3PointsBinInputs()
        {
            InitializeComponent();
            InitializeComponentEx();
            UpdateButtons();
        }

        public DialogDNP3PointsBinInputs(ACourierDNPSetting setting, List<Dnp3Point> masterPoints, List<Dnp3PointBinaryInput> configuredPoints)
            : base(setting)
        {
            InitializeComponent();
            // Must run before UpdateButtons, because the UpdateButtons override reads
            // mButtonRemoveUnfitted, which is only created inside InitializeComponentEx.
            InitializeComponentEx();

            // Created before the master loop fills them, since that loop appends unfitted items
            // and MPIs.
            mUnfittedPoints = new List<ListViewItem>();
            mUnfittedIndexes = new List<int>();

            mListViewMasterPoints.BeginUpdate();
            foreach (Dnp3Point p in masterPoints)
            {
                // Separator rows get an empty MPI cell but keep their description.
                ListViewItem item = new ListViewItem(p.IsSeparator ? string.Empty : p.MpiString);
                item.SubItems.Add(p.Desc);
                item.Tag = p;
                if (p.Unfitted)
                {
                    item.Font = new Font(item.Font, FontStyle.Italic);
                    item.ForeColor = SystemColors.GrayText;

                    mUnfittedPoints.Add(item);
                    mUnfittedIndexes.Add(p.Mpi);
                }
                mListViewMasterPoints.Items.Add(item);
            }
            mListViewMasterPoints.EndUpdate();

            mListViewConfiguredPoints.BeginUpdate();
            foreach (Dnp3PointBinaryInput p in configuredPoints)
            {
                // For example, if master MPI 7 is unfitted, every configured point referring to
                // MPI 7 is flagged here, so AddConfiguredItem later draws it gray and italic. The
                // flag is set on the caller's object before the new point is built from it.
                if (mUnfittedIndexes.Contains(p.Mpi))
                {
                    p.Unfitted = true;
                }

                Dnp3PointBinaryInput newPoint = new Dnp3PointBinaryInput(p);
                // Uses the stored CPI of the incoming point, unlike the output dialog, which
                // numbers items by their position.
                ListViewItem item = AddConfiguredItem(p.Cpi, newPoint);
                mListViewConfiguredPoints.Items.Add(item);
            }
            mListViewConfiguredPoints.EndUpdate();

            // Syncs the class list box with the selection and enables it, then renumbers and
            // refreshes the buttons.
            UpdateConfiguredPointsControls();
            UpdateIndexes();
            UpdateButtons();
        }

        protected override void OnChangeLanguage(IResourceManager rm)
        {
            base.OnChangeLanguage(rm);

            // Relabels the controls added by this class after the base relabels its own; the label
            // keeps the trailing colon that InitializeComponentEx also appends.
            mLabelClass.Text = string.Format("{0}:", LanguageResources.GetString("C&lassOfDataPoint"));
            mCheckBoxHideUnfitted.Text = LanguageResources.GetString("&HideUnfitted");
            mButtonRemoveUnfitted.Text = LanguageResources.GetString("RemoveUn&fitted");
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            // DialogDNP3PointsBinInputs
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(944, 576);
            this.Name = "DialogDNP3PointsBinInputs";
            this.Text = "Binary Inputs";
            this.Controls.SetChildIndex(this.mPanelTop, 0);
            this.Controls.SetChildIndex(this.mPanelMain, 0);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Extends the base layout: creates the three extra controls, wires their events and the
        /// selection events of both list views, places them in the base table layout, and adds the
        /// columns. The column order fixed here must match the sub-item order in AddConfiguredItem
        /// and UpdateConfiguredPointItem.
        /// </summary>
        protected override void InitializeComponentEx()
        {
            base.InitializeComponentEx();

            string cpi = LanguageResources.GetString("CPI");
            string mpi = LanguageResources.GetString("MPI");
            string desc = LanguageResources.GetString("Description");
            string cls = LanguageResources.GetString("Class");
            string classOfPoint = LanguageResources.GetString("ClassOfDataPoint");
            string classDisabled = LanguageResources.GetString("ClassDisabled");
            string class1 = LanguageResources.GetString("Class1");
            string class2 = LanguageResources.GetString("Class2");
            string class3 = LanguageResources.GetString("Class3");

            string source = LanguageResources.GetString("Source");
            string hideUnfitted = LanguageResources.GetString("&HideUnfitted");
            string removeUnfitted = LanguageResources.GetString("RemoveUn&fitted");

            mLabelClass = new Label();
            mCheckBoxHideUnfitted = new CheckBox();
            mButtonRemoveUnfitted = new Button();

            //
            // DialogDNP3PointsBinInputs
            //
            int tabIndex = 10;
            // Tab order continues upward from 10 in the order remove button, hide check box, class
            // label, class list box.
            mButtonRemoveUnfitted.TabIndex = tabIndex++;
            mCheckBoxHideUnfitted.TabIndex = tabIndex++;
            mLabelClass.TabIndex = tabIndex++;
            mListBoxClass.TabIndex = tabIndex++;			// NOTE: mListBoxClass is defined in the base class.

            this.SuspendLayout();
            mTableLayoutPanel.SuspendLayout();
            //
            // mLabelClass
            //
            mLabelClass.Text = classOfPoint + ":";
            mLabelClass.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            mLabelClass.AutoSize = true;
            // Edits to the class list box are written back to the selected configured point.
            mListBoxClass.SelectedIndexChanged += new EventHandler(mListBoxClass_SelectedIndexChanged);
            //
            // mCheckBoxHideUnfitted
            //
            mCheckBoxHideUnfitted.Text = hideUnfitted;
            // Both unfitted controls start enabled only if the setting reports unfitted points;
            // UpdateButtons later recomputes the remove button from the configured list.
            mCheckBoxHideUnfitted.Enabled = mSetting.HasUnfittedPoints();
            mCheckBoxHideUnfitted.CheckedChanged += new EventHandler(mCheckBoxHideUnfitted_CheckedChanged);
            mCheckBoxHideUnfitted.AutoSize = true;
            //
            // mButtonRemoveUnfitted
            //
            mButtonRemoveUnfitted.Text = removeUnfitted;
            mButtonRemoveUnfitted.Enabled = mSetting.HasUnfittedPoints();
            mButtonRemoveUnfitted.BackColor = SystemColors.Control;
            mButtonRemoveUnfitted.UseVisualStyleBackColor = true;
            mButtonRemoveUnfitted.Click += new EventHandler(mButtonRemoveUnfitted_Click);
            Size temp1 = mButtonRemoveUnfitted.Size;
            // Doubles the default button height while keeping its width.
            temp1.Height *= 2;
            mButtonRemoveUnfitted.Size = temp1;

            //
            // mListView1
            //
            mListViewMasterPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(mListViewMasterPoints_ItemSelectionChanged);

            //
            // mListView2
            //
            mListViewConfiguredPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(mListViewConfiguredPoints_ItemSelectionChanged);

            // The unfitted controls are hidden and disabled entirely for the DNP_2005 version.
            if (mSetting.Version == Dnp3Version.DNP_2005)
            {
                mCheckBoxHideUnfitted.Enabled = false;
                mCheckBoxHideUnfitted.Visible = false;
                mButtonRemoveUnfitted.Enabled = false;
                mButtonRemoveUnfitted.Visible = false;
            }

            //
            // mTableLayoutPanel
            //
            mTableLayoutPanel.Controls.Add(mLabelClass, 5, 11);
            mTableLayoutPanel.Controls.Add(mCheckBoxHideUnfitted, 1, 14);
            mTableLayoutPanel.Controls.Add(mButtonRemoveUnfitted, 3, 9);
            //
            // mListView1
            //
            mListViewMasterPoints.SuspendLayout();
            mListViewMasterPoints.Columns.Add(mpi, 40);
            // A width of -2 makes the ListView size the column to fit its header text.
            mListViewMasterPoints.Columns.Add(desc, -2);
            mListViewMasterPoints.ResumeLayout();

            //
            // mListView2
            //
            mListViewConfiguredPoints.SuspendLayout();
            mListViewConfiguredPoints.Columns.Add(cpi, 40);
            mListViewConfiguredPoints.Columns.Add(mpi, 40);
            mListViewConfiguredPoints.Columns.Add(desc, -2);
            mListViewConfiguredPoints.Columns.Add(cls, -2);
            // Only these four versions get a fifth Source column; sub-item index 4 exists only
            // under the same condition.
            if (mSetting.Version == Dnp3Version.DNP_NEW_1 ||
                mSetting.Version == Dnp3Version.DNP_NEW_2 ||
                mSetting.Version == Dnp3Version.DNP_NEW_3 ||
                mSetting.Version == Dnp3Version.DNP_VIRTUAL)
            {
                mListViewConfiguredPoints.Columns.Add(source, -2);
            }
            mListViewConfiguredPoints.ResumeLayout();

            mTableLayoutPanel.ResumeLayout();
            mTableLayoutPanel.PerformLayout();
            this.ResumeLayout();

            // Runs after layout has resumed, so the menu is built once every control exists.
            InitializeMenuEx();
        }

        protected void InitializeMenuEx()
        {
            InitializeMenu();
        }

        #endregion

        /// <summary>
        /// Builds a configured row for a binary input with sub-items CPI, MPI, description, class
        /// and, for the newer versions, source. Separators show only their CPI and description. Any
        /// other point type is first converted through mSetting.CreatePoint with the given CPI, and
        /// the method calls itself once with the result.
        /// </summary>
        protected override ListViewItem AddConfiguredItem(int cpi, Dnp3Point p)
        {
            ListViewItem item = null;
            Dnp3PointBinaryInput binary = p as Dnp3PointBinaryInput;
            if (binary != null)
            {
                item = new ListViewItem();
                item.Text = binary.CpiString;
                item.SubItems.Add(binary.IsSeparator ? string.Empty : binary.MpiString);
                item.SubItems.Add(binary.Desc);
                item.SubItems.Add(binary.IsSeparator ? string.Empty : binary.ClassString);
                if (mSetting.Version == Dnp3Version.DNP_NEW_1 ||
                    mSetting.Version == Dnp3Version.DNP_NEW_2 ||
                    mSetting.Version == Dnp3Version.DNP_NEW_3 ||
                    mSetting.Version == Dnp3Version.DNP_VIRTUAL)
                {
                    item.SubItems.Add(binary.IsSeparator ? string.Empty : binary.Source);
                }
                // The row owns the point through its Tag; handlers and updates later read and
                // change the point from here.
                item.Tag = binary;

                if (binary.Unfitted)
                {
                    item.Font = new Font(item.Font, FontStyle.Italic);
                    item.ForeColor = SystemColors.GrayText;
                }
            }
            else
            {
                binary = mSetting.CreatePoint(p, cpi) as Dnp3PointBinaryInput;
                item = AddConfiguredItem(cpi, binary);
            }
            return item;
        }

        private void mListViewMasterPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            UpdateButtons();
        }

        private void mListViewConfiguredPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            UpdateConfiguredPointsControls();
            UpdateButtons();
        }

        private void mListBoxClass_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index into the class list box; it is converted to a class value below.
            int cls = mListBoxClass.SelectedIndex;

            if (mListViewConfiguredPoints.SelectedItems.Count > 0)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];
                Dnp3PointBinaryInput p = (Dnp3PointBinaryInput)item.Tag;

                // With DNP_2005 the list starts at class 1, so index 1 becomes class 2; other
                // versions use the index itself as the class.
                if (mSetting.Version == Dnp3Version.DNP_2005)
                {
                    cls++;
                }

                // Separators never take a class. Because UpdateConfiguredPointsControls sets the
                // list index from the point's own class, the re-entry it triggers here finds the
                // class unchanged and does not set mModified.
                if (!p.IsSeparator && p.Class != cls)
                {
                    p.Class = cls;
                    mModified = true;
                }
                UpdateConfiguredPointItem(item);
            }
        }

        private void mCheckBoxHideUnfitted_CheckedChanged(object sender, EventArgs e)
        {
            // Checked removes every unfitted item from the master list; unchecked appends the
            // stored items again, so they return at the end of the list rather than at their old
            // positions.
            if (mCheckBoxHideUnfitted.Checked)
            {
                foreach (ListViewItem item in mListViewMasterPoints.Items)
                {
                    if ((item.Tag as Dnp3Point).Unfitted)
                    {
                        mListViewMasterPoints.Items.RemoveAt(item.Index);
                    }
                }
            }
            else
            {
                mListViewMasterPoints.BeginUpdate();
                foreach (ListViewItem item in mUnfittedPoints)
                {
                    mListViewMasterPoints.Items.Add(item);
                }
                mListViewMasterPoints.EndUpdate();
            }
        }

        /// <summary>
        /// Deletes every configured point flagged Unfitted from the setting and from the list, then
        /// renumbers the remaining points, refreshes the buttons and marks the dialog modified.
        /// </summary>
        private void mButtonRemoveUnfitted_Click(object sender, EventArgs e)
        {
            foreach (ListViewItem item in mListViewConfiguredPoints.Items)
            {
                Dnp3PointConfigured p = item.Tag as Dnp3PointConfigured;
                if (p.Unfitted)
                {
                    mSetting.RemovePoint(p);
                    mListViewConfiguredPoints.Items.Remove(item);
                }
            }

            UpdateIndexes();
            UpdateButtons();

            mModified = true;
        }

        #region Configured Points Handling

        /// <summary>
        /// Rewrites the MPI, description, class and, when that column exists, source cells from the
        /// point in the Tag; the CPI cell at index 0 is left as it is.
        /// </summary>
        protected override void UpdateConfiguredPointItem(ListViewItem item)
        {
            Dnp3PointBinaryInput p = item.Tag as Dnp3PointBinaryInput;

            item.SubItems[1].Text = p.IsSeparator ? string.Empty : p.MpiString;
            item.SubItems[2].Text = p.Desc;
            item.SubItems[3].Text = p.IsSeparator ? string.Empty : p.ClassString;
            if (mSetting.Version == Dnp3Version.DNP_NEW_1 ||
                mSetting.Version == Dnp3Version.DNP_NEW_2 ||
                mSetting.Version == Dnp3Version.DNP_NEW_3 ||
                mSetting.Version == Dnp3Version.DNP_VIRTUAL)
            {
                item.SubItems[4].Text = p.IsSeparator ? string.Empty : p.Source;
            }
        }

        /// <summary>
        /// Moves the class list box to the class of the first selected configured point and enables
        /// it. With no selection, or with a separator selected, it is disabled, and for a separator
        /// its selection is also cleared.
        /// </summary>
        protected override void UpdateConfiguredPointsControls()
        {
            bool isSeparator = false;
            bool enabled = mListViewConfiguredPoints.SelectedItems.Count > 0;
            if (enabled)
            {
                Dnp3PointBinaryInput p = (Dnp3PointBinaryInput)
                    mListViewConfiguredPoints.SelectedItems[0].Tag;

                if (p.IsSeparator)
                {
                    isSeparator = true;
                }
                else
                {
                    switch (mSetting.Version)
                    {
                        // Inverse of the mapping in mListBoxClass_SelectedIndexChanged: under
                        // DNP_2005 class 2 selects index 1; under the other listed versions class
                        // 2 selects index 2. Any other version leaves the selection untouched.
                        case Dnp3Version.DNP_2005: mListBoxClass.SelectedIndex = p.Class - 1; break;
                        case Dnp3Version.DNP_NEW_1:
                        case Dnp3Version.DNP_NEW_2:
                        case Dnp3Version.DNP_NEW_3:
                        case Dnp3Version.DNP_VIRTUAL: mListBoxClass.SelectedIndex = p.Class; break;
                    }
                }
            }
            if (isSeparator)
            {
                enabled = false;
                mListBoxClass.ClearSelected();
            }
            EnableConfiguredPointsControls(enabled);
        }

        private void EnableConfiguredPointsControls(bool enabled)
        {
            mListBoxClass.Enabled = enabled;
        }

        #endregion

        #region Buttons Handling

        /// <summary>
        /// True as soon as any configured point is Unfitted; false for an empty list or when none
        /// is flagged.
        /// </summary>
        private bool IsButtonRemoveUnfittedEnabled()
        {
            foreach (object item in mListViewConfiguredPoints.Items)
            {
                Dnp3PointConfigured p = (item as ListViewItem).Tag as Dnp3PointConfigured;
                if (p.Unfitted)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Sets the remove button from the configured list before the base class updates its own
        /// buttons.
        /// </summary>
        protected override void UpdateButtons()
        {
            mButtonRemoveUnfitted.Enabled = IsButtonRemoveUnfittedEnabled();
            base.UpdateButtons();
        }

        #endregion
    }

    /// <summary>
    /// Binary output variant: no class editing, since the class list box is hidden and disabled,
    /// and the configured list shows only CPI, MPI and description.
    /// </summary>
    public class DialogDNP3PointsBinOutputs : DialogDNP3Points
    {
        #region IDE Designed Code

        private System.ComponentModel.IContainer components = null;

        public DialogDNP3PointsBinOutputs()
        {
            InitializeComponent();
            InitializeComponentEx();
            UpdateButtons();
        }

        public DialogDNP3PointsBinOutputs(ACourierDNPSetting setting, List<Dnp3Point> masterPoints, List<Dnp3PointBinaryOutput> configuredPoints)
            : base(setting)
        {
            InitializeComponent();
            InitializeComponentEx();

            mListViewMasterPoints.BeginUpdate();
            foreach (Dnp3Point p in masterPoints)
            {
                ListViewItem item = new ListViewItem(p.IsSeparator ? string.Empty : p.MpiString);
                item.SubItems.Add(p.Desc);
                item.Tag = p;
                mListViewMasterPoints.Items.Add(item);
            }
            mListViewMasterPoints.EndUpdate();

            mListViewConfiguredPoints.BeginUpdate();
            foreach (Dnp3PointBinaryOutput p in configuredPoints)
            {
                // The CPI is taken from the item count before the add, so the points are numbered
                // 0, 1, 2 in list order regardless of their stored CPI.
                int cpi = mListViewConfiguredPoints.Items.Count;
                Dnp3PointBinaryOutput newPoint = new Dnp3PointBinaryOutput(p);
                ListViewItem item = AddConfiguredItem(cpi, newPoint);
                mListViewConfiguredPoints.Items.Add(item);
            }
            mListViewConfiguredPoints.EndUpdate();

            UpdateIndexes();
            UpdateButtons();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            // DialogDNP3PointsBinOutputs
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(944, 576);
            this.Name = "DialogDNP3PointsBinOutputs";
            this.Text = "Binary Outputs";
            this.Controls.SetChildIndex(this.mPanelTop, 0);
            this.Controls.SetChildIndex(this.mPanelMain, 0);
            this.ResumeLayout(false);
        }

        protected override void InitializeComponentEx()
        {
            base.InitializeComponentEx();

            string cpi = LanguageResources.GetString("CPI");
            string mpi = LanguageResources.GetString("MPI");
            string desc = LanguageResources.GetString("Description");

            this.SuspendLayout();
            mTableLayoutPanel.SuspendLayout();
            // Output points have no class, so the shared class list box is switched off for this
            // dialog.
            mListBoxClass.Enabled = false;
            mListBoxClass.Visible = false;

            //
            // mListView1
            //
            mListViewMasterPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(mListViewMasterPoints_ItemSelectionChanged);

            //
            // mListView2
            //
            mListViewConfiguredPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(mListViewConfiguredPoints_ItemSelectionChanged);

            //
            // mListView1
            //
            mListViewMasterPoints.SuspendLayout();
            mListViewMasterPoints.Columns.Add(mpi, 40);
            mListViewMasterPoints.Columns.Add(desc, -2);
            mListViewMasterPoints.ResumeLayout();

            //
            // mListView2
            //
            mListViewConfiguredPoints.SuspendLayout();
            mListViewConfiguredPoints.Columns.Add(cpi, 40);
            mListViewConfiguredPoints.Columns.Add(mpi, 40);
            mListViewConfiguredPoints.Columns.Add(desc, -2);
            mListViewConfiguredPoints.ResumeLayout();

            mTableLayoutPanel.ResumeLayout();
            this.ResumeLayout();
        }

        #endregion

        /// <summary>
        /// Builds a three-cell row (CPI, MPI, description) for a binary output, with empty MPI for
        /// separators. Any other point is converted through mSetting.CreatePoint and the method
        /// calls itself once with the result, so the item created on the first line is replaced in
        /// that case.
        /// </summary>
        protected override ListViewItem AddConfiguredItem(int cpi, Dnp3Point p)
        {
            ListViewItem item = new ListViewItem();
            Dnp3PointBinaryOutput binary = p as Dnp3PointBinaryOutput;
            if (binary != null)
            {
                item.Text = binary.CpiString;
                item.SubItems.Add(binary.IsSeparator ? string.Empty : binary.MpiString);
                item.SubItems.Add(binary.Desc);
                item.Tag = binary;
            }
            else
            {
                binary = mSetting.CreatePoint(p, cpi) as Dnp3PointBinaryOutput;
                item = AddConfiguredItem(cpi, binary);
            }
            return item;
        }

        private void mListViewMasterPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            UpdateButtons();
        }

        /// <summary>
        /// Outputs have no per-point controls to sync, so a change of selection only refreshes the
        /// buttons.
        /// </summary>
        private void mListViewConfiguredPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            UpdateButtons();
        }
    }
}
