/*
 * Shows LogicItem candidates in a read-only grid with address, group and name columns, next to
 * Configure and Remove buttons whose handlers are empty virtual hooks for derived dialogs. The
 * header constructor stores the unsorted source list, fills the grid with its visible items and
 * sorts it. ReloadListBoxPossibleConfig(bool) rebuilds the grid later and can also show hidden
 * items of the LOGIC group. EmptyValueAllowed is set to true only by the header constructor and is
 * cleared, together with the OK button, by DisallowEmptyValue.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;

using System.Windows.Forms;

using Melrovex.Common;

using Studio.Data.Library;
using Studio.View.Controls;
using Studio.View.Library;
using Studio.View.Module.Document.Dialogs;

using IEC103DotNetDriver.File.Iec103;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
    public class DialogLogicBase : DialogBase
    {
        /// <summary>
        /// Holds the caller's list in its given order. The grid is sorted separately, and Items
        /// returns this list, not the grid order.
        /// </summary>
        [CLSCompliant(false)]
        protected LogicItemList mListPossibleConfigurationsNotSorted;



        private System.ComponentModel.IContainer components;
        protected System.Windows.Forms.Button mButtonRemove;
        private System.Windows.Forms.Button mButtonConfigure;


        /// <summary>
        /// False after the parameterless constructor, since nothing sets it there.
        /// </summary>
        public bool EmptyValueAllowed { get; private set; }
        protected Melrovex.Controls.DGVListControl mListBoxPossibleConfig;
        protected System.Windows.Forms.TableLayoutPanel mTableLayoutPanel;
        private System.Windows.Forms.DataGridViewTextBoxColumn mLVCAddress;
        private System.Windows.Forms.DataGridViewTextBoxColumn mLVCGroup;
        private System.Windows.Forms.DataGridViewTextBoxColumn mLVCName;

        public DialogLogicBase()
            : base()
        {
            InitializeComponent();
            mListBoxPossibleConfig.NSortSupport();
        }

        /// <summary>
        /// Fills and sorts the grid from listPossibleConfigurations, then allows an empty value.
        /// </summary>
        [CLSCompliant(false)]
        public DialogLogicBase(String header, LogicItemList listPossibleConfigurations) : base()
        {
            InitializeComponent();
            mListBoxPossibleConfig.NSortSupport();
            Text = header;
            mListPossibleConfigurationsNotSorted = listPossibleConfigurations;

            ReloadListBoxPossibleConfig();
            // Registers column 2 (Name) and column 1 (Group) as sort keys, in that order, then
            // sorts the rows just loaded.
            mListBoxPossibleConfig.AddColumnToSort(2);
            mListBoxPossibleConfig.AddColumnToSort(1);
            mListBoxPossibleConfig.NSort();

            EmptyValueAllowed = true;
        }

        [CLSCompliant(false)]
        public LogicItemList Items { get { return mListPossibleConfigurationsNotSorted; } }

        /// <summary>
        /// Rebuilds the grid from scratch with only the items whose Visible flag is set. Each row
        /// gets the address, the group and the name mapped through MapProturaSymbolsToUnicode and
        /// trimmed, and the LogicItem is passed along. Unlike the public overload, this one does
        /// not sort.
        /// </summary>
        private void ReloadListBoxPossibleConfig() {
            mListBoxPossibleConfig.Items.Clear();
            foreach (LogicItem item in mListPossibleConfigurationsNotSorted) {
                if (item.Visible) {
                    mListBoxPossibleConfig.AddItem(new object[] { item.CellAddress,item.Group, Melrovex.Common.Conversion.MapProturaSymbolsToUnicode(item.Name).Trim() }, item);
                }
            }
            // If nothing is selected and rows exist, the first row is selected. An empty source
            // list leaves the grid empty with no selection.
            if (mListBoxPossibleConfig.SelectedItems.Count == 0 && mListBoxPossibleConfig.Items.Count != 0) { 
                mListBoxPossibleConfig.Items[0].Selected = true; 
            }
        }

        /// <summary>
        /// Empty hooks for Configure, Remove and double-click, which derived dialogs override.
        /// </summary>
        protected virtual void mButtonConfigure_Click(object sender, EventArgs e) {

        }

        protected virtual void mButtonRemove_Click(object sender, EventArgs e) {

        }


        protected virtual void OnListCellDoubleClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e) {

        }

        /// <summary>
        /// By default this only enables the button; derived classes can override it with their own
        /// rule.
        /// </summary>
        protected virtual void EnableRemoveButton() {
            mButtonRemove.Enabled = true;
        }

        protected override void OnChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            base.OnChangeLanguage(rm);
            mButtonConfigure.Text = Melrovex.Globalization.LanguageResources.GetString("&Configure");
            mButtonRemove.Text = Melrovex.Globalization.LanguageResources.GetString("&Remove");
            mLVCAddress.HeaderText = Melrovex.Globalization.LanguageResources.GetString("Address");
            mLVCName.HeaderText = Melrovex.Globalization.LanguageResources.GetString("Name");
            mLVCGroup.HeaderText = Melrovex.Globalization.LanguageResources.GetString("Group");
        }

        /// <summary>
        /// Rebuilds the grid like the private overload, but when islogicvisible is true, items
        /// whose Group equals LOGIC are shown even if not Visible. Sort keys are then added and the
        /// grid is sorted again.
        /// </summary>
        public void ReloadListBoxPossibleConfig(bool islogicvisible) {
            mListBoxPossibleConfig.Items.Clear();
            foreach (LogicItem item in mListPossibleConfigurationsNotSorted) {
                if (item.Visible || (islogicvisible && item.Group.Equals("LOGIC"))) {
                    mListBoxPossibleConfig.AddItem(new object[] { item.CellAddress, item.Group, Melrovex.Common.Conversion.MapProturaSymbolsToUnicode(item.Name).Trim() }, item);
                }
            }
            if (mListBoxPossibleConfig.SelectedItems.Count == 0 && mListBoxPossibleConfig.Items.Count != 0) { 
                mListBoxPossibleConfig.Items[0].Selected = true; 
            }
            mListBoxPossibleConfig.AddColumnToSort(2);
            mListBoxPossibleConfig.AddColumnToSort(1);
            mListBoxPossibleConfig.NSort();
        }

        /// <summary>
        /// Marks a value as required and disables OK; nothing in this class enables OK again.
        /// </summary>
        public void DisallowEmptyValue() {
            EmptyValueAllowed = false;
            mButtonOK.Enabled = false;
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
            this.mListBoxPossibleConfig = new Melrovex.Controls.DGVListControl();
            this.mLVCAddress = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mLVCGroup = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mLVCName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mButtonConfigure = new System.Windows.Forms.Button();
            this.mButtonRemove = new System.Windows.Forms.Button();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mPanelMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mListBoxPossibleConfig)).BeginInit();
            this.mTableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mPanelMain
            // 
            this.mPanelMain.Controls.Add(this.mTableLayoutPanel);
            this.mPanelMain.Dock = System.Windows.Forms.DockStyle.Top;
            this.mPanelMain.Size = new System.Drawing.Size(719, 295);
            // 
            // mPanelTop
            // 
            this.mPanelTop.Size = new System.Drawing.Size(719, 50);
            // 
            // mListBoxPossibleConfig
            // 
            this.mListBoxPossibleConfig.AllowUserToAddRows = false;
            this.mListBoxPossibleConfig.AllowUserToDeleteRows = false;
            this.mListBoxPossibleConfig.AllowUserToResizeRows = false;
            this.mListBoxPossibleConfig.BackgroundColor = System.Drawing.Color.White;
            this.mListBoxPossibleConfig.CellFonts = null;
            this.mListBoxPossibleConfig.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.mListBoxPossibleConfig.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mLVCAddress,
            this.mLVCGroup,
            this.mLVCName});
            this.mListBoxPossibleConfig.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mListBoxPossibleConfig.GridColor = System.Drawing.SystemColors.ControlLight;
            this.mListBoxPossibleConfig.Location = new System.Drawing.Point(10, 10);
            this.mListBoxPossibleConfig.Margin = new System.Windows.Forms.Padding(0);
            this.mListBoxPossibleConfig.Name = "mListBoxPossibleConfig";
            this.mListBoxPossibleConfig.ReadOnly = true;
            this.mListBoxPossibleConfig.RowHeadersVisible = false;
            this.mTableLayoutPanel.SetRowSpan(this.mListBoxPossibleConfig, 6);
            this.mListBoxPossibleConfig.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mListBoxPossibleConfig.Size = new System.Drawing.Size(335, 275);
            this.mListBoxPossibleConfig.TabIndex = 0;
            this.mListBoxPossibleConfig.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.OnListCellDoubleClick);
            // 
            // mLVCAddress
            // 
            this.mLVCAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.mLVCAddress.FillWeight = 25F;
            this.mLVCAddress.HeaderText = "Address";
            this.mLVCAddress.MinimumWidth = 70;
            this.mLVCAddress.Name = "mLVCAddress";
            this.mLVCAddress.ReadOnly = true;
            this.mLVCAddress.Width = 80;
            // 
            // mLVCGroup
            // 
            this.mLVCGroup.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.mLVCGroup.FillWeight = 25F;
            this.mLVCGroup.HeaderText = "Group";
            this.mLVCGroup.MinimumWidth = 60;
            this.mLVCGroup.Name = "mLVCGroup";
            this.mLVCGroup.ReadOnly = true;
            this.mLVCGroup.Width = 70;
            // 
            // mLVCName
            // 
            this.mLVCName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.mLVCName.FillWeight = 50F;
            this.mLVCName.HeaderText = "Name";
            this.mLVCName.Name = "mLVCName";
            this.mLVCName.ReadOnly = true;
            // 
            // mButtonConfigure
            // 
            this.mButtonConfigure.Location = new System.Drawing.Point(356, 33);
            this.mButtonConfigure.Name = "mButtonConfigure";
            this.mButtonConfigure.Size = new System.Drawing.Size(85, 23);
            this.mButtonConfigure.TabIndex = 2;
            this.mButtonConfigure.Text = "&Configure";
            this.mButtonConfigure.UseVisualStyleBackColor = true;
            this.mButtonConfigure.Click += new System.EventHandler(this.mButtonConfigure_Click);
            // 
            // mButtonRemove
            // 
            this.mButtonRemove.Location = new System.Drawing.Point(356, 82);
            this.mButtonRemove.Name = "mButtonRemove";
            this.mButtonRemove.Size = new System.Drawing.Size(85, 23);
            this.mButtonRemove.TabIndex = 3;
            this.mButtonRemove.Text = "&Remove";
            this.mButtonRemove.UseVisualStyleBackColor = true;
            this.mButtonRemove.Click += new System.EventHandler(this.mButtonRemove_Click);
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 7;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 335F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 13F));
            this.mTableLayoutPanel.Controls.Add(this.mButtonRemove, 3, 4);
            this.mTableLayoutPanel.Controls.Add(this.mButtonConfigure, 3, 2);
            this.mTableLayoutPanel.Controls.Add(this.mListBoxPossibleConfig, 1, 1);
            this.mTableLayoutPanel.Dock = DockStyle.Fill;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 9;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 69F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(719, 295);
            this.mTableLayoutPanel.TabIndex = 4;
            // 
            // DialogLogicBase
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.ClientSize = new System.Drawing.Size(719, 375);
            this.Name = "DialogLogicBase";
            this.mPanelMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mListBoxPossibleConfig)).EndInit();
            this.mTableLayoutPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
                
        #endregion Windows 窗体设计器生成的代码

        
        
    }
}
