/*
 * Edits the counter points of a DNP3 setting: a list of master points on one side and, on the
 * other, editable Dnp3PointCounter rows whose class and frozen flag are set through a list box, a
 * check box or the context menu. The constructor fills both list views and then syncs the edit
 * controls and buttons. Each configured ListViewItem keeps its point in Tag. Every edit changes
 * that point, sets mModified when a value really changes, and rewrites the row through
 * UpdateConfiguredPointItem. The columns depend on mSetting.Version, so the column setup,
 * AddConfiguredItem and UpdateConfiguredPointItem must keep the same subitem order.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Text;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Driver.Courier;
using Studio.MsgBox;

using Melrovex.Globalization;


namespace Studio.View.Module.Courier.Documents.Dialogs
{
    /// <summary>
    /// Dialog for ability to customise the points
    /// </summary>
    public class DialogDNP3PointsCounters : DialogDNP3Points
    {
        /// <summary>
        /// Caption for mListBoxClass; it is created and placed in the table by
        /// InitializeComponentEx, not by InitializeComponent.
        /// </summary>
        private Label mLabelClass;
        /// <summary>
        /// Shows the frozen flag of the selected configured point; its CheckedChanged handler
        /// writes the state back to that point.
        /// </summary>
        private CheckBox mCheckBoxFrozen;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// constructors
        /// </summary>
        public DialogDNP3PointsCounters()
        {
            // Builds the controls and columns without loading any points.
            InitializeComponent();
            InitializeComponentEx();
            UpdateButtons();
        }
        /// <summary>
        /// Loads master points as display rows and configured counters as editable rows, then syncs
        /// the edit controls, indexes and buttons.
        /// </summary>
        public DialogDNP3PointsCounters(ACourierDNPSetting setting, List<Dnp3Point> masterPoints, List<Dnp3PointCounter> configuredPoints)
            : base(setting)
        {
            InitializeComponent();
            InitializeComponentEx();
            
            // Master rows show the MPI and the description, and separators get an empty MPI cell;
            // the point itself is kept in Tag.
            mListViewMasterPoints.BeginUpdate();
            foreach (Dnp3Point p in masterPoints)
            {
                // create 
                ListViewItem item = new ListViewItem(p.IsSeparator ? string.Empty : p.MpiString);
                item.SubItems.Add(p.Desc);
                item.Tag = p;
                mListViewMasterPoints.Items.Add(item);
            }
            mListViewMasterPoints.EndUpdate();

            mListViewConfiguredPoints.BeginUpdate();
            foreach (Dnp3PointCounter configuredPoint in configuredPoints)
            {
                // The current row count is the next zero-based position and is passed as the cpi,
                // so the third point gets 2.
                int nCpi = mListViewConfiguredPoints.Items.Count;
                // Each row holds a new Dnp3PointCounter built from the given one, not the caller's
                // instance.
                Dnp3PointCounter p = new Dnp3PointCounter(configuredPoint);
                ListViewItem item = AddConfiguredItem(nCpi, p);
                mListViewConfiguredPoints.Items.Add(item);
            }
            mListViewConfiguredPoints.EndUpdate();

            // Runs after both lists are filled so the controls, indexes and buttons reflect the
            // loaded rows.
            UpdateConfiguredPointsControls();
            UpdateIndexes();
            UpdateButtons();            
        }
        /// <summary>
        /// Re-applies the translated texts of the class label and frozen check box after the base
        /// texts when the language changes.
        /// </summary>
        protected override void OnChangeLanguage(IResourceManager rm)
        {
            base.OnChangeLanguage(rm);
            mLabelClass.Text = string.Format("{0}:", LanguageResources.GetString("C&lassOfDataPoint"));
            mCheckBoxFrozen.Text = LanguageResources.GetString("&Frozen");
        }
        
        /// <summary>
        /// Adds the class label and frozen check box to the base layout, hooks the selection and
        /// edit events, and builds list view columns that match the rows written by
        /// AddConfiguredItem. It runs after base.InitializeComponentEx because it uses the base's
        /// mListBoxClass, mTableLayoutPanel and list views.
        /// </summary>
        protected override void InitializeComponentEx()
        {
            base.InitializeComponentEx();

            string columnNameCPI = LanguageResources.GetString("CPI");
            string columnNameMPI = LanguageResources.GetString("MPI");
            string columnNameDesc = LanguageResources.GetString("Description");
            string columnNameUnits = LanguageResources.GetString("Units");
            string columnNameClass = LanguageResources.GetString("Class");

            string labelClass = LanguageResources.GetString("ClassOfDataPoint");
            string labelClassDisabled = LanguageResources.GetString("ClassDisabled");
            string labelClass1 = LanguageResources.GetString("Class1");
            string labelClass2 = LanguageResources.GetString("Class2");
            string labelClass3 = LanguageResources.GetString("Class3");
            
            string labelFrozen = LanguageResources.GetString("Frozen");


            this.mLabelClass = new Label();
            this.mCheckBoxFrozen = new CheckBox();

            // Tab order continues from 10: the label is 10, the class list box 11 and the frozen
            // check box 12.
            int tabIndex = 10;
            this.mLabelClass.TabIndex = tabIndex++;
            this.mListBoxClass.TabIndex = tabIndex++;
            this.mCheckBoxFrozen.TabIndex = tabIndex++;

            // Layout is suspended while controls are added and is resumed in reverse order at the
            // end.
            this.SuspendLayout();
            this.mTableLayoutPanel.SuspendLayout();            

            // Label class
            //
            this.mLabelClass.Text = labelClass+":";

            this.mLabelClass.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.mLabelClass.AutoSize = true;

            // Listbox Class
            //
            this.mListBoxClass.SelectedIndexChanged += new System.EventHandler(this.mListBoxClass_SelectedIndexChanged);            

            // CheckBox frozen
            //
            this.mCheckBoxFrozen.Text = labelFrozen;
            // Both edit handlers write only to the first selected configured point.
            this.mCheckBoxFrozen.CheckedChanged += new System.EventHandler(this.mCheckBoxFrozen_CheckedChanged);
            this.mCheckBoxFrozen.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.mCheckBoxFrozen.AutoSize = true;
            // RightToLeft places the box to the right of its text, matching the right anchor.
            this.mCheckBoxFrozen.RightToLeft = RightToLeft.Yes;                        
            
            // list views
            // 
            this.mListViewMasterPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(this.mListViewMasterPoints_ItemSelectionChanged);
            this.mListViewConfiguredPoints.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(this.mListViewConfiguredPoints_ItemSelectionChanged);
                        
            // s1998 devices get no class selection: the label and list box are hidden and
            // disabled, and no Class column is added below.
            if( mSetting.Version == Dnp3Version.Ver1999_s1998_1  ) // controls for s1998 devices
            {
                this.mLabelClass.Enabled = false;
                this.mLabelClass.Visible = false;
                this.mListBoxClass.Enabled = false;
                this.mListBoxClass.Visible = false;
            }

            // Table cells are given as column, row: the label goes at 5,11 and the check box at
            // 6,12.
            mTableLayoutPanel.Controls.Add(this.mLabelClass, 5, 11);
            mTableLayoutPanel.Controls.Add(this.mCheckBoxFrozen, 6, 12);


            this.mListViewMasterPoints.SuspendLayout();            
            // In WinForms a width of -2 sizes a column to its header, and the last column fills
            // the remaining width.
            mListViewMasterPoints.Columns.Add(columnNameMPI, 40);
            mListViewMasterPoints.Columns.Add(columnNameDesc, -2);                       
            this.mListViewMasterPoints.ResumeLayout();


            this.mListViewConfiguredPoints.SuspendLayout();            
            // Column order must match the subitem indexes used by AddConfiguredItem and
            // UpdateConfiguredPointItem: CPI 0, MPI 1, Description 2, Units 3, then Class 4 and
            // Frozen 5, or Frozen 4 when there is no Class column.
            mListViewConfiguredPoints.Columns.Add(columnNameCPI, 40);
            mListViewConfiguredPoints.Columns.Add(columnNameMPI, 40);
            mListViewConfiguredPoints.Columns.Add(columnNameDesc, -2);
            mListViewConfiguredPoints.Columns.Add(columnNameUnits, -2);
            // Only these four versions show a per-point class.
            if( mSetting.Version == Dnp3Version.Ver2009_s2009
              ||mSetting.Version == Dnp3Version.Ver2009_Britevo8
              ||mSetting.Version == Dnp3Version.Ver2005_s2005
              ||mSetting.Version == Dnp3Version.Ver2005_Britevo8
              )
            {
                this.mListViewConfiguredPoints.Columns.Add(columnNameClass, -2);                 
            }            
            // The Frozen column is added for every version, always last.
            mListViewConfiguredPoints.Columns.Add(labelFrozen, -2);
            this.mListViewConfiguredPoints.ResumeLayout();

            this.mTableLayoutPanel.ResumeLayout();            
            this.mTableLayoutPanel.PerformLayout();

            this.ResumeLayout();

            // Appends the class and frozen items to the context menu once the layout is done.
            InitializeMenuEx();
        }

        /// <summary>
        /// Builds the configured-points context menu. For the 2005 and 2009 versions it adds the
        /// base class menu and then a separator; all versions then get the two frozen commands.
        /// </summary>
        protected void InitializeMenuEx()
        {
            if (mSetting.Version == Dnp3Version.Ver2009_s2009
              || mSetting.Version == Dnp3Version.Ver2009_Britevo8
              || mSetting.Version == Dnp3Version.Ver2005_s2005
              || mSetting.Version == Dnp3Version.Ver2005_Britevo8
              )
            { // create 'select class' menu
                InitializeMenu();
            }

            // menu for setting frozen option for all items
            string menuItemNameAllFrozen = LanguageResources.GetString("SetAllFrozen");
            string menuItemNameNoneFrozen = LanguageResources.GetString("SetNoneFrozen");
            if (mSetting.Version == Dnp3Version.Ver2009_s2009
              || mSetting.Version == Dnp3Version.Ver2009_Britevo8
              || mSetting.Version == Dnp3Version.Ver2005_s2005
              || mSetting.Version == Dnp3Version.Ver2005_Britevo8
              ) // if 'select class' menu is on then we need to add separator too
            {
                mContextMenuStrip.Items.Add(new ToolStripSeparator());
            }
            // Both commands go to SetFrozenForAll, which asks for confirmation first.
            mContextMenuStrip.Items.Add(menuItemNameAllFrozen, null, new EventHandler(SetAllFrozen));            
            mContextMenuStrip.Items.Add(menuItemNameNoneFrozen, null, new EventHandler(SetNoneFrozen));                    
        }

        protected void SetAllFrozen(object sender, EventArgs e)
        {
            SetFrozenForAll(true);
        }

        protected void SetNoneFrozen(object sender, EventArgs e)
        {
            SetFrozenForAll(false);                        
        }


        /// <summary>
        /// Sets or clears Frozen on every configured row after a Yes/No question. The question is
        /// built from the same resource text as the chosen menu item, in the form confirm-text
        /// "action"?.
        /// </summary>
        protected void SetFrozenForAll(bool bFrozen)
        {
            string sConfirm = LanguageResources.GetString("ConfirmAction");                        
            string sAction="";
            if( bFrozen!=false )
            {
                sAction = LanguageResources.GetString("SetAllFrozen");
            }
            else
            {
                sAction = LanguageResources.GetString("SetNoneFrozen");
            }

            string sMsg = string.Format("{0} \"{1}\"?", sConfirm, sAction);


            // Only a No answer cancels; any other result goes ahead.
            if (StudioMessageBox.Show(this, sMsg, sConfirm, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
            {
                return;
            }

            // A wait cursor is shown during the loop, and the previous cursor is restored
            // afterwards.
            Cursor cursorTmp = System.Windows.Forms.Cursor.Current;
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            // BeginUpdate holds back repainting until EndUpdate, so the list redraws once after
            // all rows have changed.
            mListViewConfiguredPoints.BeginUpdate(); // stop controls updating
            foreach (ListViewItem item in mListViewConfiguredPoints.Items)
            {                
                Dnp3PointCounter p = item.Tag as Dnp3PointCounter;
                // mModified is set only when a point actually changes, but every row, separators
                // included, is still redrawn.
                if (p.Frozen != bFrozen)
                {
                    p.Frozen = bFrozen;
                    mModified = true;
                }
                UpdateConfiguredPointItem(item);
            }
            // Columns are resized to their headers after the new texts are in place.
            mListViewConfiguredPoints.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
            mListViewConfiguredPoints.EndUpdate();

            System.Windows.Forms.Cursor.Current = cursorTmp;

            // Re-syncs the check box with the selected point, whose flag may have just changed.
            UpdateConfiguredPointsControls();
        }


        /// <summary>
        /// Builds a configured row. A Dnp3PointCounter is shown directly, with its subitems in the
        /// column order from InitializeComponentEx and the point in Tag. Any other Dnp3Point is
        /// first turned into a counter by mSetting.CreatePoint using cpi and then passed through
        /// this method again.
        /// </summary>
        protected override ListViewItem AddConfiguredItem(int cpi, Dnp3Point p)
        {
            ListViewItem item = new ListViewItem();
            Dnp3PointCounter p2 = p as Dnp3PointCounter;
            if (p2 != null) 
            {
                item.Text = p2.CpiString;
                // Separators show only the CPI and the description; their other cells stay empty.
                item.SubItems.Add(p2.IsSeparator ? string.Empty : p2.MpiString);
                item.SubItems.Add(p2.Desc);                                                        
                item.SubItems.Add(p2.IsSeparator ? string.Empty : p2.Unit);                                
                if (mSetting.Version == Dnp3Version.Ver2009_s2009
                  ||mSetting.Version == Dnp3Version.Ver2009_Britevo8
                  ||mSetting.Version == Dnp3Version.Ver2005_s2005
                  ||mSetting.Version == Dnp3Version.Ver2005_Britevo8
                   )
                {
                    item.SubItems.Add(p2.IsSeparator ? string.Empty : p2.ClassString);
                }
                item.SubItems.Add(p2.IsSeparator ? string.Empty : p2.FrozenString);
                item.Tag = p2;
            }
            else
            { // if it is another kind of point (not a counter) then we need to re-create it                
                // The second call takes the branch above once CreatePoint returns a
                // Dnp3PointCounter.
                p2 = mSetting.CreatePoint(p, cpi) as Dnp3PointCounter;
                item = AddConfiguredItem(cpi, p2);
            }

            return item;
        }


        /// <summary>
        /// A master selection only affects which buttons are enabled.
        /// </summary>
        private void mListViewMasterPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            UpdateButtons();
        }

        /// <summary>
        /// A configured selection changes which point the class and frozen controls show, so they
        /// are re-synced before the buttons.
        /// </summary>
        private void mListViewConfiguredPoints_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            UpdateConfiguredPointsControls();
            UpdateButtons();
        }


        /// <summary>
        /// Writes the list box choice into the first selected configured point. It also fires when
        /// UpdateConfiguredPointsControls sets SelectedIndex; the inequality check then finds no
        /// change and leaves mModified untouched.
        /// </summary>
        private void mListBoxClass_SelectedIndexChanged(object sender, EventArgs e)
        {
            // set point class if selected item changed
            int nSel = mListBoxClass.SelectedIndex;
            
            if (mListViewConfiguredPoints.SelectedItems.Count > 0)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];                        
                // The list box index is zero-based while s1998 classes start at 1, so index 0 maps
                // to class 1; other versions use the index as the class.
                if (mSetting.Version == Dnp3Version.Ver1999_s1998_1 ) // controls for s1998 devices
                {
                   nSel++;
                }
                Dnp3PointCounter p = item.Tag as Dnp3PointCounter;
                // Separators keep their class; the row is redrawn either way.
                if (!p.IsSeparator && p.Class != nSel)
                {
                    p.Class = nSel;
                    mModified = true;
                }
                UpdateConfiguredPointItem(item);
            }
        }

        /// <summary>
        /// Copies the check box state into the first selected configured point. Like the class
        /// handler, it also fires when the state is set by code, and the comparison leaves
        /// mModified unchanged when the values already match.
        /// </summary>
        private void mCheckBoxFrozen_CheckedChanged(object sender, EventArgs e)
        {
            // set frozen if state changed
            if (mListViewConfiguredPoints.SelectedItems.Count > 0)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];
                Dnp3PointCounter p = item.Tag as Dnp3PointCounter;
                if (p.Frozen != mCheckBoxFrozen.Checked)
                {
                    p.Frozen = mCheckBoxFrozen.Checked;
                    mModified = true;
                }
                UpdateConfiguredPointItem(item);
            }
        }

        /// <summary>
        /// Refreshes subitems 1 onward from the point in Tag and leaves the CPI text in subitem 0
        /// as it is. Index 4 is Frozen for s1998; for 2005 and 2009 it is Class and Frozen moves to
        /// 5. A version not listed gets no class or frozen refresh.
        /// </summary>
        protected override void UpdateConfiguredPointItem(ListViewItem item)
        {            
            Dnp3PointCounter p = item.Tag as Dnp3PointCounter;
            item.SubItems[1].Text = p.IsSeparator ? string.Empty : p.MpiString;
            item.SubItems[2].Text = p.Desc;
            item.SubItems[3].Text = p.IsSeparator ? string.Empty : p.Unit;
            switch (mSetting.Version)
            {
                case Dnp3Version.Ver1999_s1998_1 :
                    item.SubItems[4].Text = p.FrozenString;
                    break;
                case Dnp3Version.Ver2009_s2009 :
                case Dnp3Version.Ver2009_Britevo8 :
                case Dnp3Version.Ver2005_s2005 :                
                case Dnp3Version.Ver2005_Britevo8 :                
                    item.SubItems[4].Text = p.IsSeparator ? string.Empty : p.ClassString;
                    item.SubItems[5].Text = p.IsSeparator ? string.Empty : p.FrozenString;
                    break;
            }        
        }

        /// <summary>
        /// Loads the first selected point's class and frozen flag into the controls and enables
        /// them. With no selection, or when that row is a separator, the controls are disabled; for
        /// a separator they are also cleared.
        /// </summary>
        protected override void UpdateConfiguredPointsControls()
        {
            bool bMoreThanOnePointConfigured = false;            
            bool bEnabled = mListViewConfiguredPoints.SelectedItems.Count > 0;
            if (bEnabled)
            {
                ListViewItem item = mListViewConfiguredPoints.SelectedItems[0];
                Dnp3PointCounter p = item.Tag as Dnp3PointCounter;

                if (!p.IsSeparator)
                {
                    // class controls
                    switch (mSetting.Version)
                    {
                        case Dnp3Version.Ver1999_s1998_1:                            
                            // For example, class 1 on s1998 selects list index 0, while a 2005 or
                            // 2009 class selects the same index number.
                            mListBoxClass.SelectedIndex = p.Class-1; // starts from 1 for s1998
                            break;
                        case Dnp3Version.Ver2009_s2009:
                        case Dnp3Version.Ver2009_Britevo8:
                        case Dnp3Version.Ver2005_s2005:
                        case Dnp3Version.Ver2005_Britevo8:                            
                            mListBoxClass.SelectedIndex = p.Class; // starts from 0 
                            break;
                    }
                    
                    // frozen option control
                    mCheckBoxFrozen.Checked = p.Frozen;                    
                }
                else
                {
                    // Set when the selected row is a separator; it causes the controls to be
                    // cleared and disabled below.
                    bMoreThanOnePointConfigured = true;
                }                
            }
            if (bMoreThanOnePointConfigured)
            {
                bEnabled = false;
                mListBoxClass.ClearSelected();
                mCheckBoxFrozen.Checked = false;
            }
            EnableConfiguredPointsControls(bEnabled);
        }

        private void EnableConfiguredPointsControls(bool enabled)
        {
            mListBoxClass.Enabled = enabled;
            mCheckBoxFrozen.Enabled = enabled;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is disposed only during explicit disposal; the base Dispose always runs.
            if (disposing && (components != null)) 
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }


        /// <summary>
        /// Sets the form size and title. The SetChildIndex calls leave mPanelMain at z-order 0 with
        /// mPanelTop just behind it.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();

            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(944, 576);
            this.Name = "DialogDNP3PointsCounters";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "Counters";
            this.Controls.SetChildIndex(this.mPanelTop, 0);
            this.Controls.SetChildIndex(this.mPanelMain, 0);
            
            this.ResumeLayout(false);
        }
    }
}
