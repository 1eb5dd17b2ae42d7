using Melrovex.Globalization;

namespace Studio.View.Module.IEC61850
{
    partial class DocumentImportSCL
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

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocumentImportSCL));
            this.progressPanel = new Studio.View.Controls.UCProgressPanel();
            this.toolStripCommands = new System.Windows.Forms.ToolStrip();
            this.mToolStripButtonCheckAll = new System.Windows.Forms.ToolStripButton();
            this.mToolStripButtonUncheckAll = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mToolStripButtonViewSCL = new System.Windows.Forms.ToolStripButton();
            this.mToolStripButtonRefresh = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mToolStripButtonImport = new System.Windows.Forms.ToolStripButton();
            this.toolTipIedAlreadyExists = new System.Windows.Forms.ToolTip(this.components);
            this.mDataGridView = new System.Windows.Forms.DataGridView();
            this.mDataGridViewColumnImport = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.mDataGridViewColumnName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDataGridViewColumnType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDataGridViewColumnManufacturer = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDataGridViewColumnModelNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDataGridViewColumnConfigVersion = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mDataGridViewContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.showFullDetailsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolTipIedWithoutModel = new System.Windows.Forms.ToolTip(this.components);
            this.toolStripCommands.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).BeginInit();
            this.mDataGridViewContextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // progressPanel
            // 
            this.progressPanel.BackColor = System.Drawing.Color.Transparent;
            this.progressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.progressPanel.Label = "Loading";
            this.progressPanel.Location = new System.Drawing.Point(0, 0);
            this.progressPanel.Maximum = 100;
            this.progressPanel.Name = "progressPanel";
            this.progressPanel.Size = new System.Drawing.Size(692, 286);
            this.progressPanel.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressPanel.TabIndex = 2;
            this.progressPanel.Value = 0;
            this.progressPanel.Visible = false;
            // 
            // toolStripCommands
            // 
            this.toolStripCommands.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripCommands.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mToolStripButtonCheckAll,
            this.mToolStripButtonUncheckAll,
            this.toolStripSeparator2,
            this.mToolStripButtonViewSCL,
            this.mToolStripButtonRefresh,
            this.toolStripSeparator1,
            this.mToolStripButtonImport});
            this.toolStripCommands.Location = new System.Drawing.Point(0, 0);
            this.toolStripCommands.Name = "toolStripCommands";
            this.toolStripCommands.Size = new System.Drawing.Size(692, 25);
            this.toolStripCommands.TabIndex = 3;
            this.toolStripCommands.Text = LanguageResources.GetString("SettingsCommands");
            // 
            // mToolStripButtonCheckAll
            // 
            this.mToolStripButtonCheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mToolStripButtonCheckAll.Image = global::Studio.View.Module.IEC61850.Properties.Resources.CheckBoxHS;
            this.mToolStripButtonCheckAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mToolStripButtonCheckAll.Name = "mToolStripButtonCheckAll";
            this.mToolStripButtonCheckAll.Size = new System.Drawing.Size(23, 22);
            this.mToolStripButtonCheckAll.Text = LanguageResources.GetString("CheckAll");
            this.mToolStripButtonCheckAll.Click += new System.EventHandler(this.mToolStrinpButtonCheckAll_Click);
            // 
            // mToolStripButtonUncheckAll
            // 
            this.mToolStripButtonUncheckAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mToolStripButtonUncheckAll.Image = global::Studio.View.Module.IEC61850.Properties.Resources.UnCeckBoxHS;
            this.mToolStripButtonUncheckAll.ImageTransparentColor = System.Drawing.Color.White;
            this.mToolStripButtonUncheckAll.Name = "mToolStripButtonUncheckAll";
            this.mToolStripButtonUncheckAll.Size = new System.Drawing.Size(23, 22);
            this.mToolStripButtonUncheckAll.Text = LanguageResources.GetString("UncheckAll");
            this.mToolStripButtonUncheckAll.Click += new System.EventHandler(this.mToolStripButtonUncheckAll_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // mToolStripButtonViewSCL
            // 
            this.mToolStripButtonViewSCL.Image = ((System.Drawing.Image)(resources.GetObject("mToolStripButtonViewSCL.Image")));
            this.mToolStripButtonViewSCL.ImageTransparentColor = System.Drawing.Color.White;
            this.mToolStripButtonViewSCL.Name = "mToolStripButtonViewSCL";
            this.mToolStripButtonViewSCL.Size = new System.Drawing.Size(85, 22);
            this.mToolStripButtonViewSCL.Text = LanguageResources.GetString("ViewSCL");
            this.mToolStripButtonViewSCL.Click += new System.EventHandler(this.mToolStripButtonViewSCL_Click);
            // 
            // mToolStripButtonRefresh
            // 
            this.mToolStripButtonRefresh.Image = global::Studio.View.Module.IEC61850.Properties.Resources.RefreshDocViewHS;
            this.mToolStripButtonRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mToolStripButtonRefresh.Name = "mToolStripButtonRefresh";
            this.mToolStripButtonRefresh.Size = new System.Drawing.Size(75, 22);
            this.mToolStripButtonRefresh.Text = LanguageResources.GetString("Refresh");
            this.mToolStripButtonRefresh.ToolTipText = LanguageResources.GetString("RefreshDeviceList");
            this.mToolStripButtonRefresh.Click += new System.EventHandler(this.mToolStripButtonRefresh_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // mToolStripButtonImport
            // 
            this.mToolStripButtonImport.Image = global::Studio.View.Module.IEC61850.Properties.Resources.DownloadHS;
            this.mToolStripButtonImport.ImageTransparentColor = System.Drawing.Color.White;
            this.mToolStripButtonImport.Name = "mToolStripButtonImport";
            this.mToolStripButtonImport.Size = new System.Drawing.Size(65, 22);
            this.mToolStripButtonImport.Text = LanguageResources.GetString("Import");
            this.mToolStripButtonImport.ToolTipText = LanguageResources.GetString("ImportSelectedDevices");
            this.mToolStripButtonImport.Click += new System.EventHandler(this.mToolStripButtonImport_Click);
            // 
            // toolTipIedAlreadyExists
            // 
            this.toolTipIedAlreadyExists.IsBalloon = true;
            this.toolTipIedAlreadyExists.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Warning;
            this.toolTipIedAlreadyExists.UseAnimation = false;
            // 
            // mDataGridView
            // 
            this.mDataGridView.AllowUserToAddRows = false;
            this.mDataGridView.AllowUserToDeleteRows = false;
            this.mDataGridView.AllowUserToResizeColumns = false;
            this.mDataGridView.AllowUserToResizeRows = false;
            this.mDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mDataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mDataGridViewColumnImport,
            this.mDataGridViewColumnName,
            this.mDataGridViewColumnType,
            this.mDataGridViewColumnManufacturer,
            this.mDataGridViewColumnModelNumber,
            this.mDataGridViewColumnConfigVersion});
            this.mDataGridView.ContextMenuStrip = this.mDataGridViewContextMenuStrip;
            this.mDataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDataGridView.Location = new System.Drawing.Point(0, 25);
            this.mDataGridView.MultiSelect = false;
            this.mDataGridView.Name = "mDataGridView";
            this.mDataGridView.RowHeadersVisible = false;
            this.mDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mDataGridView.Size = new System.Drawing.Size(692, 261);
            this.mDataGridView.TabIndex = 4;
            this.mDataGridView.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.mDataGridView_CellValueChanged);
            this.mDataGridView.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.mDataGridView_CellDoubleClick);
            this.mDataGridView.CurrentCellDirtyStateChanged += new System.EventHandler(this.mDataGridView_CurrentCellDirtyStateChanged);
            this.mDataGridView.SelectionChanged += new System.EventHandler(this.mDataGridView_SelectionChanged);
            // 
            // mDataGridViewColumnImport
            // 
            this.mDataGridViewColumnImport.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader;
            this.mDataGridViewColumnImport.HeaderText = LanguageResources.GetString("Import");
            this.mDataGridViewColumnImport.Name = "mDataGridViewColumnImport";
            this.mDataGridViewColumnImport.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.mDataGridViewColumnImport.Width = 42;
            // 
            // mDataGridViewColumnName
            // 
            this.mDataGridViewColumnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mDataGridViewColumnName.HeaderText = LanguageResources.GetString("Name");
            this.mDataGridViewColumnName.Name = "mDataGridViewColumnName";
            this.mDataGridViewColumnName.ReadOnly = true;
            this.mDataGridViewColumnName.Width = 60;
            // 
            // mDataGridViewColumnType
            // 
            this.mDataGridViewColumnType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mDataGridViewColumnType.HeaderText = LanguageResources.GetString("Type");
            this.mDataGridViewColumnType.Name = "mDataGridViewColumnType";
            this.mDataGridViewColumnType.ReadOnly = true;
            this.mDataGridViewColumnType.Width = 56;
            // 
            // mDataGridViewColumnManufacturer
            // 
            this.mDataGridViewColumnManufacturer.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mDataGridViewColumnManufacturer.HeaderText = LanguageResources.GetString("Manufacturer");
            this.mDataGridViewColumnManufacturer.Name = "mDataGridViewColumnManufacturer";
            this.mDataGridViewColumnManufacturer.ReadOnly = true;
            this.mDataGridViewColumnManufacturer.Width = 95;
            // 
            // mDataGridViewColumnModelNumber
            // 
            this.mDataGridViewColumnModelNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mDataGridViewColumnModelNumber.HeaderText = LanguageResources.GetString("ModelNumber");
            this.mDataGridViewColumnModelNumber.Name = "mDataGridViewColumnModelNumber";
            this.mDataGridViewColumnModelNumber.ReadOnly = true;
            this.mDataGridViewColumnModelNumber.Width = 93;
            // 
            // mDataGridViewColumnConfigVersion
            // 
            this.mDataGridViewColumnConfigVersion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.mDataGridViewColumnConfigVersion.HeaderText = LanguageResources.GetString("ConfigVersion");
            this.mDataGridViewColumnConfigVersion.Name = "mDataGridViewColumnConfigVersion";
            this.mDataGridViewColumnConfigVersion.ReadOnly = true;
            // 
            // mDataGridViewContextMenuStrip
            // 
            this.mDataGridViewContextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.showFullDetailsToolStripMenuItem});
            this.mDataGridViewContextMenuStrip.Name = "mDataGridViewContextMenuStrip";
            this.mDataGridViewContextMenuStrip.Size = new System.Drawing.Size(176, 26);
            this.mDataGridViewContextMenuStrip.Opening += new System.ComponentModel.CancelEventHandler(this.mDataGridViewContextMenuStrip_Opening);
            // 
            // showFullDetailsToolStripMenuItem
            // 
            this.showFullDetailsToolStripMenuItem.Image = global::Studio.View.Module.IEC61850.Properties.Resources.EditTableHS;
            this.showFullDetailsToolStripMenuItem.Name = "showFullDetailsToolStripMenuItem";
            this.showFullDetailsToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.showFullDetailsToolStripMenuItem.Text = LanguageResources.GetString("ShowFullDetails");
            this.showFullDetailsToolStripMenuItem.Click += new System.EventHandler(this.showFullDetailsToolStripMenuItem_Click);
            // 
            // toolTipIedWithoutModel
            // 
            this.toolTipIedWithoutModel.IsBalloon = true;
            this.toolTipIedWithoutModel.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Warning;
            this.toolTipIedWithoutModel.UseAnimation = false;
            // 
            // DocumentImportSCL
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(692, 286);
            this.Controls.Add(this.mDataGridView);
            this.Controls.Add(this.toolStripCommands);
            this.Controls.Add(this.progressPanel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "DocumentImportSCL";
            this.TabText = LanguageResources.GetString("ImportSCL");
            this.Text = LanguageResources.GetString("ImportSCL");
            this.ToolTipText = LanguageResources.GetString("ExportSclFile");
            this.toolStripCommands.ResumeLayout(false);
            this.toolStripCommands.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).EndInit();
            this.mDataGridViewContextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Studio.View.Controls.UCProgressPanel progressPanel;
        private System.Windows.Forms.ToolStrip toolStripCommands;
        private System.Windows.Forms.ToolTip toolTipIedAlreadyExists;
        private System.Windows.Forms.ToolStripButton mToolStripButtonViewSCL;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton mToolStripButtonImport;
        private System.Windows.Forms.ToolStripButton mToolStripButtonCheckAll;
        private System.Windows.Forms.ToolStripButton mToolStripButtonUncheckAll;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton mToolStripButtonRefresh;
        private System.Windows.Forms.DataGridView mDataGridView;
        private System.Windows.Forms.ContextMenuStrip mDataGridViewContextMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem showFullDetailsToolStripMenuItem;
        private System.Windows.Forms.DataGridViewCheckBoxColumn mDataGridViewColumnImport;
        private System.Windows.Forms.DataGridViewTextBoxColumn mDataGridViewColumnName;
        private System.Windows.Forms.DataGridViewTextBoxColumn mDataGridViewColumnType;
        private System.Windows.Forms.DataGridViewTextBoxColumn mDataGridViewColumnManufacturer;
        private System.Windows.Forms.DataGridViewTextBoxColumn mDataGridViewColumnModelNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn mDataGridViewColumnConfigVersion;
        private System.Windows.Forms.ToolTip toolTipIedWithoutModel;
    }
}
