namespace Studio.View.Module.Systems.Dialogs {
    partial class SavePx30SettingsInPrintFilesDialog {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if ( disposing && (components != null) ) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SavePx30SettingsInPrintFilesDialog));
            this.tablePanelPageLayout = new System.Windows.Forms.TableLayoutPanel();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.mSeparatorPanel2 = new System.Windows.Forms.Panel();
            this.mSeparatorPanel = new System.Windows.Forms.Panel();
            this.mTitlePanel = new System.Windows.Forms.StatusStrip();
            this.mTitleIcon = new System.Windows.Forms.ToolStripStatusLabel();
            this.mLabelCategory = new System.Windows.Forms.ToolStripStatusLabel();
            this.mSubTitle = new System.Windows.Forms.Label();
            this.mNameColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mSystemTree = new Studio.View.Module.General.TLV.Controls.TLVControl();
            this.mChbIncludeUserNotes = new System.Windows.Forms.CheckBox();
            this.tablePanelPageLayout.SuspendLayout();
            this.mTitlePanel.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tablePanelPageLayout
            // 
            this.tablePanelPageLayout.ColumnCount = 1;
            this.tablePanelPageLayout.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tablePanelPageLayout.Controls.Add(this.mSeparatorPanel2, 0, 5);
            this.tablePanelPageLayout.Controls.Add(this.mSeparatorPanel, 0, 3);
            this.tablePanelPageLayout.Controls.Add(this.mTitlePanel, 0, 0);
            this.tablePanelPageLayout.Controls.Add(this.mSystemTree, 0, 4);
            this.tablePanelPageLayout.Controls.Add(this.mSubTitle, 0, 1);
            this.tablePanelPageLayout.Controls.Add(this.tableLayoutPanel1, 0, 6);
            this.tablePanelPageLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tablePanelPageLayout.Location = new System.Drawing.Point(0, 0);
            this.tablePanelPageLayout.Name = "tablePanelPageLayout";
            this.tablePanelPageLayout.RowCount = 7;
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.Size = new System.Drawing.Size(784, 561);
            this.tablePanelPageLayout.TabIndex = 0;
            // 
            // buttonCancel
            // 
            this.buttonCancel.AutoSize = true;
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(700, 3);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 0;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            // 
            // buttonOK
            // 
            this.buttonOK.AutoSize = true;
            this.buttonOK.Location = new System.Drawing.Point(619, 3);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // mSeparatorPanel2
            // 
            this.mSeparatorPanel2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparatorPanel2.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mSeparatorPanel2.Location = new System.Drawing.Point(0, 525);
            this.mSeparatorPanel2.Margin = new System.Windows.Forms.Padding(0);
            this.mSeparatorPanel2.MaximumSize = new System.Drawing.Size(0, 1);
            this.mSeparatorPanel2.Name = "mSeparatorPanel2";
            this.mSeparatorPanel2.Size = new System.Drawing.Size(784, 1);
            this.mSeparatorPanel2.TabIndex = 8;
            // 
            // mSeparatorPanel
            // 
            this.mSeparatorPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparatorPanel.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mSeparatorPanel.Location = new System.Drawing.Point(0, 93);
            this.mSeparatorPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mSeparatorPanel.MaximumSize = new System.Drawing.Size(0, 1);
            this.mSeparatorPanel.Name = "mSeparatorPanel";
            this.mSeparatorPanel.Size = new System.Drawing.Size(784, 1);
            this.mSeparatorPanel.TabIndex = 7;
            // 
            // mTitlePanel
            // 
            this.mTitlePanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.mTitlePanel.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitlePanel.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTitleIcon,
            this.mLabelCategory});
            this.mTitlePanel.Location = new System.Drawing.Point(0, 0);
            this.mTitlePanel.MinimumSize = new System.Drawing.Size(0, 60);
            this.mTitlePanel.Name = "mTitlePanel";
            this.mTitlePanel.Size = new System.Drawing.Size(784, 60);
            this.mTitlePanel.SizingGrip = false;
            this.mTitlePanel.TabIndex = 5;
            this.mTitlePanel.Text = "Status";
            // 
            // mTitleIcon
            // 
            this.mTitleIcon.Image = global::Studio.View.Module.Systems.Properties.Resources.Gear;
            this.mTitleIcon.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.mTitleIcon.Margin = new System.Windows.Forms.Padding(10, 3, 3, 2);
            this.mTitleIcon.Name = "mTitleIcon";
            this.mTitleIcon.Size = new System.Drawing.Size(32, 55);
            // 
            // mLabelCategory
            // 
            this.mLabelCategory.Name = "mLabelCategory";
            this.mLabelCategory.Size = new System.Drawing.Size(724, 55);
            this.mLabelCategory.Spring = true;
            this.mLabelCategory.Text = "Settings Files Selection";
            this.mLabelCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mSubTitle
            // 
            this.mSubTitle.AutoSize = true;
            this.mSubTitle.Dock = System.Windows.Forms.DockStyle.Left;
            this.mSubTitle.Location = new System.Drawing.Point(3, 70);
            this.mSubTitle.Margin = new System.Windows.Forms.Padding(3, 10, 3, 10);
            this.mSubTitle.Name = "mSubTitle";
            this.mSubTitle.Size = new System.Drawing.Size(304, 13);
            this.mSubTitle.TabIndex = 6;
            this.mSubTitle.Text = "Please select settings files to save in Print Files, then click \'OK\'.";
            this.mSubTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mNameColumn
            // 
            this.mNameColumn.MaxColumnWidth = 600;
            this.mNameColumn.MinColumnWidth = 200;
            this.mNameColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mNameColumn.Text = "Setting Files";
            this.mNameColumn.TooltipText = null;
            this.mNameColumn.Width = 400;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.buttonOK, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.buttonCancel, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.mChbIncludeUserNotes, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 529);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(778, 29);
            this.tableLayoutPanel1.TabIndex = 9;
            // 
            // mSystemTree
            // 
            this.mSystemTree.BackColor = System.Drawing.Color.White;
            this.mSystemTree.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.mSystemTree.Columns.Add(this.mNameColumn);
            this.mSystemTree.DefaultToolTipProvider = null;
            this.mSystemTree.DisableDefaultAppKeyBehaviour = false;
            this.mSystemTree.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSystemTree.DragDropMarkColor = System.Drawing.Color.Black;
            this.mSystemTree.FullRowSelect = true;
            this.mSystemTree.LineColor = System.Drawing.SystemColors.ControlDark;
            this.mSystemTree.Location = new System.Drawing.Point(3, 97);
            this.mSystemTree.Model = null;
            this.mSystemTree.Name = "mSystemTree";
            this.mSystemTree.SelectedNode = null;
            this.mSystemTree.SelectionMode = Melrovex.TLV.Tree.TreeSelectionMode.MultiSelect;
            this.mSystemTree.ShowNodeToolTips = true;
            this.mSystemTree.Size = new System.Drawing.Size(778, 425);
            this.mSystemTree.TabIndex = 1;
            this.mSystemTree.Text = "tlvControl1";
            this.mSystemTree.UseColumns = true;
            // 
            // mChbIncludeUserNotes
            // 
            this.mChbIncludeUserNotes.AutoSize = true;
            this.mChbIncludeUserNotes.Location = new System.Drawing.Point(3, 3);
            this.mChbIncludeUserNotes.Name = "mChbIncludeUserNotes";
            this.mChbIncludeUserNotes.Size = new System.Drawing.Size(113, 17);
            this.mChbIncludeUserNotes.TabIndex = 2;
            this.mChbIncludeUserNotes.Text = "Include user notes";
            this.mChbIncludeUserNotes.UseVisualStyleBackColor = true;
            // 
            // SavePx30SettingsInPrintFilesDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(784, 561);
            this.Controls.Add(this.tablePanelPageLayout);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(800, 600);
            this.Name = "SavePx30SettingsInPrintFilesDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Save P/Cx30 Settings in Print Files";
            this.Load += new System.EventHandler(this.SelectFilesDialog_Load);
            this.tablePanelPageLayout.ResumeLayout(false);
            this.tablePanelPageLayout.PerformLayout();
            this.mTitlePanel.ResumeLayout(false);
            this.mTitlePanel.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tablePanelPageLayout;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button buttonOK;
        private General.TLV.Controls.TLVControl mSystemTree;
        private Melrovex.TLV.Tree.TreeColumn mNameColumn;
        private System.Windows.Forms.StatusStrip mTitlePanel;
        private System.Windows.Forms.ToolStripStatusLabel mTitleIcon;
        private System.Windows.Forms.ToolStripStatusLabel mLabelCategory;
        private System.Windows.Forms.Label mSubTitle;
        private System.Windows.Forms.Panel mSeparatorPanel;
        private System.Windows.Forms.Panel mSeparatorPanel2;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.CheckBox mChbIncludeUserNotes;
    }
}
