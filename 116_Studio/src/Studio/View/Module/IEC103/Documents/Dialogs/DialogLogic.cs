/*
 * Adds an operator panel to the ored logic selection dialog, so the user can give each selected
 * LogicItem NOT, AND, OR, AND NOT or OR NOT. The panel is placed into the inherited table layout.
 * Its controls are enabled by the position of the selected entry: the first entry may carry only
 * NOT or nothing, and later entries take a binary operator. Selecting an entry copies its operator
 * into the buttons, and clicking a button writes the operator back into the entry and reinserts
 * it. The mSettingOperatorsState flag keeps these two directions from triggering each other.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;


using IEC103DotNetDriver.File.Iec103;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
    public class DialogLogic : DialogLogicOred
    {
        /// <summary>
        /// True while SetOperatorButtons pushes an item's operator into the controls. Each
        /// CheckedChanged handler returns early while it is set, so these programmatic checks are
        /// not written back into the selected item.
        /// </summary>
        private bool mSettingOperatorsState;
        private System.ComponentModel.IContainer components;

        public System.Windows.Forms.TableLayoutPanel mTableLayoutPanelOperators;
        public System.Windows.Forms.GroupBox mGroupBoxLogicOperators;
        /// <summary>
        /// The four radio buttons share mTableLayoutPanelOperators as their container, so WinForms
        /// treats them as one exclusive group. The NOT check box is not part of that exclusivity.
        /// </summary>
        public System.Windows.Forms.RadioButton mRadioButtonAND;
        public System.Windows.Forms.RadioButton mRadioButtonOR;
        public System.Windows.Forms.RadioButton mRadioButtonANDNOT;
        public System.Windows.Forms.RadioButton mRadioButtonORNOT;
        public System.Windows.Forms.CheckBox mCheckBoxNOT;

        /// <summary>
        /// The order matters. InitializeComponent creates the operator controls before
        /// InitializeComponentEx moves the group box into the inherited layout and hooks selection
        /// changes. SetOperatorsGroupVisibility then sets the initial enabled state.
        /// </summary>
        public DialogLogic()
            : base()
        {
            InitializeComponent();
            InitializeComponentEx();
            SetOperatorsGroupVisibility();
            // Re-evaluate which operators are allowed whenever the selection list grows or
            // shrinks.
            OnSelectionListElementAdded += new EventHandler(DialogLogic_OnSelectionListElementAdded);
            OnSelectionListElementRemoved += new EventHandler(DialogLogic_OnSelectionListElementRemoved);
        }

        private void DialogLogic_OnSelectionListElementRemoved(object sender, EventArgs e)
        {
            SetOperatorsGroupVisibility();
        }

        private void DialogLogic_OnSelectionListElementAdded(object sender, EventArgs e)
        {
            SetOperatorsGroupVisibility();
        }

        /// <summary>
        /// Uses only the selected index. At -1 all five controls are disabled, at 0 only NOT is
        /// enabled, and from 1 up the four binary radio buttons are enabled and NOT is disabled.
        /// For example, selecting the third entry (index 2) allows AND, OR, AND NOT or OR NOT but
        /// not a bare NOT.
        /// </summary>
        private void SetOperatorsGroupVisibility()
        {
            int index = mListBoxSelection.SelectedIndex;

            if (index < 0)
            {
                //nothing selected -> most probably dragged (not select) items to the selectionlist -> disable operators
                mRadioButtonAND.Enabled = false;
                mRadioButtonOR.Enabled = false;
                mRadioButtonANDNOT.Enabled = false;
                mRadioButtonORNOT.Enabled = false;
                mCheckBoxNOT.Enabled = false;
                return;
            }

            if (index == 0)
            {
                //first has to have no operator or NOT
                mRadioButtonAND.Enabled = false;
                mRadioButtonOR.Enabled = false;
                mRadioButtonANDNOT.Enabled = false;
                mRadioButtonORNOT.Enabled = false;
                mCheckBoxNOT.Enabled = true;
                return;
            }

            if (index > 0)
            {
                //operators allowed
                mRadioButtonAND.Enabled = true;
                mRadioButtonOR.Enabled = true;
                mRadioButtonANDNOT.Enabled = true;
                mRadioButtonORNOT.Enabled = true;
                mCheckBoxNOT.Enabled = false;
            }
        }



        //this method updates operators so that first config has no operator or NOT and the others always have a binary operator
        protected override void UpdateOperators()
        {
            // Walks the selection list in display order. i is incremented inside the test, so only
            // the first pass takes the first-entry branch.
            int i = 0;
            foreach (LogicItem item in mListBoxSelection.Items)
            {
                if (i++ == 0)
                {
                    // The first entry drops any binary part. AND or OR becomes None, AND NOT or OR
                    // NOT becomes NOT, and any value not listed also becomes None.
                    if (item.Operator == LogicOperators.OR || item.Operator == LogicOperators.AND || item.Operator == LogicOperators.None)
                    {
                        item.Operator = LogicOperators.None;
                    }
                    else if (item.Operator == LogicOperators.OR_NOT || item.Operator == LogicOperators.AND_NOT || item.Operator == LogicOperators.NOT)
                    {
                        item.Operator = LogicOperators.NOT;
                    }
                    else
                    {
                        item.Operator = LogicOperators.None;
                    }
                }
                else
                {
                    // Later entries need a binary operator, so None becomes OR and a bare NOT
                    // becomes OR NOT, while AND, OR, AND NOT and OR NOT are kept. Example: an
                    // entry holding NOT that moves from first to second place becomes OR NOT.
                    if (item.Operator == LogicOperators.None)
                    {
                        item.Operator = LogicOperators.OR;
                    }
                    else if (item.Operator == LogicOperators.NOT)
                    {
                        item.Operator = LogicOperators.OR_NOT;
                    }
                }
            }
            // The items were changed in place, so the selection list is refreshed to show the new
            // operators.
            RefreshSelectionList();
        }

        /// <summary>
        /// Same setup as the parameterless constructor, except that the header, candidate list and
        /// selection limit are first passed to the base dialog.
        /// </summary>
        [CLSCompliant(false)]
        public DialogLogic(String header, LogicItemList listPossibleConfigurations, int maxNrOfSelections) : base(header, listPossibleConfigurations, maxNrOfSelections)
        {
            InitializeComponent();
            InitializeComponentEx();
            SetOperatorsGroupVisibility();
            OnSelectionListElementAdded += new EventHandler(DialogLogic_OnSelectionListElementAdded);
            OnSelectionListElementRemoved += new EventHandler(DialogLogic_OnSelectionListElementRemoved);
        }

        private void InitializeComponentEx()
        {
            SuspendLayout();

            mTableLayoutPanel.SuspendLayout();
            // Places the operator group box in column 5, row 6 of the inherited mTableLayoutPanel,
            // which the base constructor has already built.
            mTableLayoutPanel.Controls.Add(mGroupBoxLogicOperators, 5, 6);
            mTableLayoutPanel.ResumeLayout(false);
            mTableLayoutPanel.PerformLayout();

            ResumeLayout(false);

            // From here on, each change of the selected entry syncs the buttons to that entry's
            // operator and re-evaluates which buttons are enabled.
            mListBoxSelection.SelectedValueChanged += new EventHandler(mListBoxSelection_SelectedValueChanged);
        }

        /// <summary>
        /// Checking NOT stores NOT on the selected entry, and unchecking stores None. True is
        /// passed on, so the entry is rewritten in both cases, unlike the radio handlers, which act
        /// only when a button becomes checked.
        /// </summary>
        protected void mCheckBoxNOT_CheckedChanged(object sender, EventArgs e)
        {
            if (mSettingOperatorsState)
            {
                return;
            }
            CheckBox c = (CheckBox)sender;

            LogicItem selected = mListBoxSelection.SelectedItem as LogicItem;
            if (selected == null)
            {
                return;
            }
            LogicItem oper = selected;

            if (c.Checked == true)
            {
                oper.Operator = LogicOperators.NOT;
            }
            else
            {
                oper.Operator = LogicOperators.None;
            }

            SetSelectedItemOperatorValue(true, oper.Operator);
        }

        /// <summary>
        /// Raised both for the button that gets checked and for the one in the group that gets
        /// unchecked. Only the checked one stores its operator, so one click writes once; the AND,
        /// OR NOT and AND NOT handlers follow the same pattern.
        /// </summary>
        protected void mRadioButtonOR_CheckedChanged(object sender, EventArgs e)
        {
            if (mSettingOperatorsState)
            {
                return;
            }

            RadioButton r = (RadioButton)sender;

            if (r.Checked == true)
            {
                LogicOperators oper = LogicOperators.OR;
                SetSelectedItemOperatorValue(r.Checked, oper);
            }
        }

        protected void mRadioButtonAND_CheckedChanged(object sender, EventArgs e)
        {
            if (mSettingOperatorsState)
            {
                return;
            }
            RadioButton r = (RadioButton)sender;

            if (r.Checked == true)
            {
                LogicOperators oper = LogicOperators.AND;
                SetSelectedItemOperatorValue(r.Checked, oper);
            }
        }

        protected void mRadioButtonORNOT_CheckedChanged(object sender, EventArgs e)
        {
            if (mSettingOperatorsState)
            {
                return;
            }
            RadioButton r = (RadioButton)sender;

            if (r.Checked == true)
            {
                LogicOperators oper = LogicOperators.OR_NOT;
                SetSelectedItemOperatorValue(r.Checked, oper);
            }
        }

        protected void mRadioButtonANDNOT_CheckedChanged(object sender, EventArgs e)
        {
            if (mSettingOperatorsState)
            {
                return;
            }
            RadioButton r = (RadioButton)sender;

            if (r.Checked == true)
            {
                LogicOperators oper = LogicOperators.AND_NOT;
                SetSelectedItemOperatorValue(r.Checked, oper);
            }
        }

        /// <summary>
        /// With no selection, only the enabled state is updated. Otherwise the buttons are first
        /// set from the entry's operator under the guard flag, then enabled or disabled for its
        /// position.
        /// </summary>
        private void mListBoxSelection_SelectedValueChanged(object sender, EventArgs e)
        {
            LogicItem selectedItem = mListBoxSelection.SelectedItem as LogicItem;
            if (selectedItem == null)
            {
                SetOperatorsGroupVisibility();
                return;
            }

            SetOperatorButtons(selectedItem.Operator);
            SetOperatorsGroupVisibility();
        }

        /// <summary>
        /// Writes oper into the selected entry only when p is true, and does nothing when there is
        /// no selection. Removing and reinserting the same object at the same index lets the list
        /// show the updated entry, and restoring SelectedIndex keeps the user's selection.
        /// </summary>
        private void SetSelectedItemOperatorValue(bool p, LogicOperators oper)
        {
            LogicItem parameter = mListBoxSelection.SelectedItem as LogicItem;
            int index = mListBoxSelection.SelectedIndex;

            if (parameter == null)
            {
                return;
            }


            if (p)
            { //checked
                parameter.Operator = oper;
                mListBoxSelection.Items.RemoveAt(index);
                mListBoxSelection.Items.Insert(index, parameter);
                mListBoxSelection.SelectedIndex = index;
            }
        }

        private void SetOperatorButtons(LogicOperators logicOperators)
        {
            // Set before any Checked change so the CheckedChanged handlers ignore these
            // programmatic updates; it is cleared again at the end.
            mSettingOperatorsState = true;

            switch (logicOperators)
            {
                case LogicOperators.AND:
                    mRadioButtonAND.Checked = true;
                    break;

                case LogicOperators.AND_NOT:
                    mRadioButtonANDNOT.Checked = true;
                    break;

                case LogicOperators.OR:
                    mRadioButtonOR.Checked = true;
                    break;

                case LogicOperators.OR_NOT:
                    mRadioButtonORNOT.Checked = true;
                    break;

                // None, NOT or any other value leaves all four radio buttons unchecked, since none
                // of them applies.
                default:
                    mRadioButtonAND.Checked = false;
                    mRadioButtonOR.Checked = false;
                    mRadioButtonANDNOT.Checked = false;
                    mRadioButtonORNOT.Checked = false;
                    break;
            }

            // The NOT box mirrors only a bare NOT. AND NOT and OR NOT are shown through their
            // radio buttons and leave it unchecked.
            if (logicOperators == LogicOperators.NOT)
            {
                mCheckBoxNOT.Checked = true;
            }
            else
            {
                mCheckBoxNOT.Checked = false;
            }

            mSettingOperatorsState = false;
        }

        protected override void OnChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            base.OnChangeLanguage(rm);
            mGroupBoxLogicOperators.Text = Melrovex.Globalization.LanguageResources.GetString("&Operator");
        }



        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.mTableLayoutPanelOperators = new System.Windows.Forms.TableLayoutPanel();
            this.mRadioButtonOR = new System.Windows.Forms.RadioButton();
            this.mRadioButtonAND = new System.Windows.Forms.RadioButton();
            this.mCheckBoxNOT = new System.Windows.Forms.CheckBox();
            this.mRadioButtonORNOT = new System.Windows.Forms.RadioButton();
            this.mRadioButtonANDNOT = new System.Windows.Forms.RadioButton();
            this.mGroupBoxLogicOperators = new System.Windows.Forms.GroupBox();
            this.mTableLayoutPanelOperators.SuspendLayout();
            this.mGroupBoxLogicOperators.SuspendLayout();
            this.SuspendLayout();
            // 
            // mPanelTop
            // 
            this.mPanelTop.Size = new System.Drawing.Size(719, 50);
            // 
            // mTableLayoutPanelOperators
            // 
            this.mTableLayoutPanelOperators.ColumnCount = 3;
            this.mTableLayoutPanelOperators.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33F));
            this.mTableLayoutPanelOperators.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 34F));
            this.mTableLayoutPanelOperators.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33F));
            this.mTableLayoutPanelOperators.Controls.Add(this.mRadioButtonOR, 0, 0);
            this.mTableLayoutPanelOperators.Controls.Add(this.mRadioButtonAND, 1, 0);
            this.mTableLayoutPanelOperators.Controls.Add(this.mCheckBoxNOT, 2, 0);
            this.mTableLayoutPanelOperators.Controls.Add(this.mRadioButtonORNOT, 0, 1);
            this.mTableLayoutPanelOperators.Controls.Add(this.mRadioButtonANDNOT, 1, 1);
            this.mTableLayoutPanelOperators.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanelOperators.Location = new System.Drawing.Point(3, 16);
            this.mTableLayoutPanelOperators.Margin = new System.Windows.Forms.Padding(0);
            this.mTableLayoutPanelOperators.Name = "mTableLayoutPanelOperators";
            this.mTableLayoutPanelOperators.RowCount = 2;
            this.mTableLayoutPanelOperators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mTableLayoutPanelOperators.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mTableLayoutPanelOperators.Size = new System.Drawing.Size(194, 81);
            this.mTableLayoutPanelOperators.TabIndex = 4;
            // 
            // mRadioButtonOR
            // 
            this.mRadioButtonOR.AutoSize = true;
            this.mRadioButtonOR.Dock = DockStyle.Fill;
            this.mRadioButtonOR.Location = new System.Drawing.Point(3, 3);
            this.mRadioButtonOR.Name = "mRadioButtonOR";
            this.mRadioButtonOR.Size = new System.Drawing.Size(58, 34);
            this.mRadioButtonOR.TabIndex = 0;
            this.mRadioButtonOR.TabStop = true;
            this.mRadioButtonOR.Text = "OR";
            this.mRadioButtonOR.UseVisualStyleBackColor = true;
            this.mRadioButtonOR.CheckedChanged += new System.EventHandler(this.mRadioButtonOR_CheckedChanged);
            // 
            // mRadioButtonAND
            // 
            this.mRadioButtonAND.AutoSize = true;
            this.mRadioButtonAND.Dock = DockStyle.Fill;
            this.mRadioButtonAND.Location = new System.Drawing.Point(67, 3);
            this.mRadioButtonAND.Name = "mRadioButtonAND";
            this.mRadioButtonAND.Size = new System.Drawing.Size(59, 34);
            this.mRadioButtonAND.TabIndex = 1;
            this.mRadioButtonAND.TabStop = true;
            this.mRadioButtonAND.Text = "AND";
            this.mRadioButtonAND.UseVisualStyleBackColor = true;
            this.mRadioButtonAND.CheckedChanged += new System.EventHandler(this.mRadioButtonAND_CheckedChanged);
            // 
            // mCheckBoxNOT
            // 
            this.mCheckBoxNOT.AutoSize = true;
            this.mCheckBoxNOT.Dock = DockStyle.Fill;
            this.mCheckBoxNOT.Location = new System.Drawing.Point(132, 3);
            this.mCheckBoxNOT.Name = "mCheckBoxNOT";
            this.mCheckBoxNOT.Size = new System.Drawing.Size(59, 34);
            this.mCheckBoxNOT.TabIndex = 2;
            this.mCheckBoxNOT.Text = "NOT";
            this.mCheckBoxNOT.UseVisualStyleBackColor = true;
            this.mCheckBoxNOT.CheckedChanged += new System.EventHandler(this.mCheckBoxNOT_CheckedChanged);
            // 
            // mRadioButtonORNOT
            // 
            this.mRadioButtonORNOT.AutoSize = true;
            this.mRadioButtonORNOT.Dock = DockStyle.Fill;
            this.mRadioButtonORNOT.Location = new System.Drawing.Point(3, 43);
            this.mRadioButtonORNOT.Name = "mRadioButtonORNOT";
            this.mRadioButtonORNOT.Size = new System.Drawing.Size(58, 35);
            this.mRadioButtonORNOT.TabIndex = 0;
            this.mRadioButtonORNOT.TabStop = true;
            this.mRadioButtonORNOT.Text = "OR NOT";
            this.mRadioButtonORNOT.UseVisualStyleBackColor = true;
            this.mRadioButtonORNOT.CheckedChanged += new System.EventHandler(this.mRadioButtonORNOT_CheckedChanged);
            // 
            // mRadioButtonANDNOT
            // 
            this.mRadioButtonANDNOT.AutoSize = true;
            this.mTableLayoutPanelOperators.SetColumnSpan(this.mRadioButtonANDNOT, 2);
            this.mRadioButtonANDNOT.Dock = DockStyle.Fill;
            this.mRadioButtonANDNOT.Location = new System.Drawing.Point(67, 43);
            this.mRadioButtonANDNOT.Name = "mRadioButtonANDNOT";
            this.mRadioButtonANDNOT.Size = new System.Drawing.Size(124, 35);
            this.mRadioButtonANDNOT.TabIndex = 1;
            this.mRadioButtonANDNOT.TabStop = true;
            this.mRadioButtonANDNOT.Text = "AND NOT";
            this.mRadioButtonANDNOT.UseVisualStyleBackColor = true;
            this.mRadioButtonANDNOT.CheckedChanged += new System.EventHandler(this.mRadioButtonANDNOT_CheckedChanged);
            // 
            // mGroupBoxLogicOperators
            // 
            this.mGroupBoxLogicOperators.Controls.Add(this.mTableLayoutPanelOperators);
            this.mGroupBoxLogicOperators.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mGroupBoxLogicOperators.Location = new System.Drawing.Point(373, 175);
            this.mGroupBoxLogicOperators.Name = "mGroupBoxLogicOperators";
            this.mGroupBoxLogicOperators.Size = new System.Drawing.Size(200, 100);
            this.mGroupBoxLogicOperators.TabIndex = 4;
            this.mGroupBoxLogicOperators.TabStop = false;
            this.mGroupBoxLogicOperators.Text = "&Operator";
            // 
            // DialogLogic
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(719, 375);
            this.Name = "DialogLogic";
            this.mTableLayoutPanelOperators.ResumeLayout(false);
            this.mTableLayoutPanelOperators.PerformLayout();
            this.mGroupBoxLogicOperators.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion Windows 窗体设计器生成的代码



    }
}
