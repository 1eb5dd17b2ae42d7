using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Systems.Dialogs
{
    partial class ExportFilesDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ExportFilesDialog));
            this.tablePanelPageLayout = new System.Windows.Forms.TableLayoutPanel();
            this.mSeparatorPanel2 = new System.Windows.Forms.Panel();
            this.mSeparatorPanel = new System.Windows.Forms.Panel();
            this.mTitlePanel = new System.Windows.Forms.StatusStrip();
            this.mTitleIcon = new System.Windows.Forms.ToolStripStatusLabel();
            this.mLabelCategory = new System.Windows.Forms.ToolStripStatusLabel();
            this.mNameColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.mLoadingLabel = new System.Windows.Forms.Label();
            this.mSubTitle = new System.Windows.Forms.Label();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.mExportToOneFolderCheckBox = new System.Windows.Forms.CheckBox();
            this.mSystemTree = new Studio.View.Module.General.TLV.Controls.TLVControl();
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
            this.tablePanelPageLayout.Controls.Add(this.mLoadingLabel, 0, 2);
            this.tablePanelPageLayout.Controls.Add(this.mSubTitle, 0, 1);
            this.tablePanelPageLayout.Controls.Add(this.tableLayoutPanel1, 0, 6);
            this.tablePanelPageLayout.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tablePanelPageLayout.Location = new System.Drawing.Point(0, 0);
            this.tablePanelPageLayout.Margin = new System.Windows.Forms.Padding(4);
            this.tablePanelPageLayout.Name = "tablePanelPageLayout";
            this.tablePanelPageLayout.RowCount = 7;
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 49F));
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tablePanelPageLayout.Size = new System.Drawing.Size(1045, 690);
            this.tablePanelPageLayout.TabIndex = 0;
            // 
            // mSeparatorPanel2
            // 
            this.mSeparatorPanel2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparatorPanel2.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mSeparatorPanel2.Location = new System.Drawing.Point(0, 640);
            this.mSeparatorPanel2.Margin = new System.Windows.Forms.Padding(0);
            this.mSeparatorPanel2.MaximumSize = new System.Drawing.Size(0, 1);
            this.mSeparatorPanel2.Name = "mSeparatorPanel2";
            this.mSeparatorPanel2.Size = new System.Drawing.Size(1045, 1);
            this.mSeparatorPanel2.TabIndex = 8;
            // 
            // mSeparatorPanel
            // 
            this.mSeparatorPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparatorPanel.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mSeparatorPanel.Location = new System.Drawing.Point(0, 140);
            this.mSeparatorPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mSeparatorPanel.MaximumSize = new System.Drawing.Size(0, 1);
            this.mSeparatorPanel.Name = "mSeparatorPanel";
            this.mSeparatorPanel.Size = new System.Drawing.Size(1045, 1);
            this.mSeparatorPanel.TabIndex = 7;
            // 
            // mTitlePanel
            // 
            this.mTitlePanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.mTitlePanel.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitlePanel.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.mTitlePanel.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTitleIcon,
            this.mLabelCategory});
            this.mTitlePanel.Location = new System.Drawing.Point(0, 0);
            this.mTitlePanel.MinimumSize = new System.Drawing.Size(0, 74);
            this.mTitlePanel.Name = "mTitlePanel";
            this.mTitlePanel.Padding = new System.Windows.Forms.Padding(1, 0, 19, 0);
            this.mTitlePanel.Size = new System.Drawing.Size(1045, 74);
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
            this.mTitleIcon.Size = new System.Drawing.Size(32, 69);
            // 
            // mLabelCategory
            // 
            this.mLabelCategory.Name = "mLabelCategory";
            this.mLabelCategory.Size = new System.Drawing.Size(980, 68);
            this.mLabelCategory.Spring = true;
            this.mLabelCategory.Text = "MCL/CID Files Selection";
            this.mLabelCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mNameColumn
            // 
            this.mNameColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mNameColumn.Text = "";
            this.mNameColumn.TooltipText = null;
            // 
            // mLoadingLabel
            // 
            this.mLoadingLabel.AutoSize = true;
            this.mLoadingLabel.Location = new System.Drawing.Point(4, 123);
            this.mLoadingLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.mLoadingLabel.Name = "mLoadingLabel";
            this.mLoadingLabel.Size = new System.Drawing.Size(71, 17);
            this.mLoadingLabel.TabIndex = 2;
            this.mLoadingLabel.Text = "Loading...";
            // 
            // mSubTitle
            // 
            this.mSubTitle.AutoSize = true;
            this.mSubTitle.Dock = System.Windows.Forms.DockStyle.Left;
            this.mSubTitle.Location = new System.Drawing.Point(4, 74);
            this.mSubTitle.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.mSubTitle.Name = "mSubTitle";
            this.mSubTitle.Size = new System.Drawing.Size(359, 49);
            this.mSubTitle.TabIndex = 6;
            this.mSubTitle.Text = "Please select MCL/CID files to export, then click \'Export\'.";
            this.mSubTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.buttonOK, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.buttonCancel, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.mExportToOneFolderCheckBox, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(4, 645);
            this.tableLayoutPanel1.Margin = new System.Windows.Forms.Padding(4);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(1037, 41);
            this.tableLayoutPanel1.TabIndex = 9;
            // 
            // buttonOK
            // 
            this.buttonOK.AutoSize = true;
            this.buttonOK.Location = new System.Drawing.Point(825, 4);
            this.buttonOK.Margin = new System.Windows.Forms.Padding(4);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(100, 33);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Text = "Export";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.AutoSize = true;
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(933, 4);
            this.buttonCancel.Margin = new System.Windows.Forms.Padding(4);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(100, 33);
            this.buttonCancel.TabIndex = 0;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            // 
            // mExportToOneFolderCheckBox
            // 
            this.mExportToOneFolderCheckBox.AutoSize = true;
            this.mExportToOneFolderCheckBox.Dock = System.Windows.Forms.DockStyle.Left;
            this.mExportToOneFolderCheckBox.Location = new System.Drawing.Point(4, 4);
            this.mExportToOneFolderCheckBox.Margin = new System.Windows.Forms.Padding(4);
            this.mExportToOneFolderCheckBox.Name = "mExportToOneFolderCheckBox";
            this.mExportToOneFolderCheckBox.Size = new System.Drawing.Size(201, 33);
            this.mExportToOneFolderCheckBox.TabIndex = 0;
            this.mExportToOneFolderCheckBox.Text = "Export all files to one folder";
            this.mExportToOneFolderCheckBox.UseVisualStyleBackColor = true;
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
            this.mSystemTree.LineColor = System.Drawing.SystemColors.ControlDark;
            this.mSystemTree.Location = new System.Drawing.Point(4, 145);
            this.mSystemTree.Margin = new System.Windows.Forms.Padding(4);
            this.mSystemTree.Model = null;
            this.mSystemTree.Name = "mSystemTree";
            this.mSystemTree.SelectedNode = null;
            this.mSystemTree.Size = new System.Drawing.Size(1037, 491);
            this.mSystemTree.TabIndex = 1;
            this.mSystemTree.Text = "tlvControl1";
            // 
            // ExportFilesDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(1045, 690);
            this.Controls.Add(this.tablePanelPageLayout);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(594, 605);
            this.Name = "ExportFilesDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "ExportFilesDialog";
            this.Load += new System.EventHandler(this.ExportFilesDialog_Load);
            this.tablePanelPageLayout.ResumeLayout(false);
            this.tablePanelPageLayout.PerformLayout();
            this.mTitlePanel.ResumeLayout(false);
            this.mTitlePanel.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private Studio.View.Module.General.TLV.Controls.TLVControl mSystemTree;
        private Melrovex.TLV.Tree.TreeColumn mNameColumn;
        private Label mLoadingLabel;
        private CheckBox mExportToOneFolderCheckBox;
        private StatusStrip mTitlePanel;
        private ToolStripStatusLabel mTitleIcon;
        private ToolStripStatusLabel mLabelCategory;
        private Label mSubTitle;
        private System.Windows.Forms.Panel mSeparatorPanel;
        private System.Windows.Forms.Panel mSeparatorPanel2;
        private TableLayoutPanel tableLayoutPanel1;
        private TableLayoutPanel tablePanelPageLayout;
        private Button buttonCancel;
        private Button buttonOK;
    }
}
