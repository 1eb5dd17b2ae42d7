namespace Studio.View.Panel.Search
{
    partial class PanelSearch
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PanelSearch));
            this.toolStrip = new System.Windows.Forms.ToolStrip();
            this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
            this.mTSTBSearch = new System.Windows.Forms.ToolStripTextBox();
            this.mTSBRefresh = new System.Windows.Forms.ToolStripButton();
            this.mTSBCancel = new System.Windows.Forms.ToolStripButton();
            this.mTSProgressBar = new System.Windows.Forms.ToolStripProgressBar();
            this.imageListSmall = new System.Windows.Forms.ImageList(this.components);
            this.listView = new Studio.View.Controls.CCListView();
            this.columnHeaderType = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderObject = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderDescription = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderStorage = new System.Windows.Forms.ColumnHeader();
            this.columnHeaderPath = new System.Windows.Forms.ColumnHeader();
            this.toolStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip
            // 
            this.toolStrip.AutoSize = false;
            this.toolStrip.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.toolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripLabel1,
            this.mTSTBSearch,
            this.mTSBRefresh,
            this.mTSBCancel,
            this.mTSProgressBar});
            this.toolStrip.Location = new System.Drawing.Point(0, 0);
            this.toolStrip.Name = "toolStrip";
            this.toolStrip.Padding = new System.Windows.Forms.Padding(2);
            this.toolStrip.Size = new System.Drawing.Size(809, 34);
            this.toolStrip.TabIndex = 0;
            this.toolStrip.Text = "mToolStrip";
            // 
            // toolStripLabel1
            // 
            this.toolStripLabel1.Name = "toolStripLabel1";
            this.toolStripLabel1.Size = new System.Drawing.Size(40, 27);
            this.toolStripLabel1.Text = "Search";
            // 
            // mTSTBSearch
            // 
            this.mTSTBSearch.BackColor = System.Drawing.Color.Snow;
            this.mTSTBSearch.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTSTBSearch.Name = "mTSTBSearch";
            this.mTSTBSearch.Size = new System.Drawing.Size(200, 30);
            // Mono lays a tool strip text box out at its text box's preferred width (0) unless a minimum is set.
            this.mTSTBSearch.TextBox.MinimumSize = new System.Drawing.Size(200, 0);
            this.mTSTBSearch.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.mTSTBSearch.TextChanged += new System.EventHandler(this.mTSTBSearch_TextChanged);
            // 
            // mTSBRefresh
            // 
            this.mTSBRefresh.Image = global::Studio.View.Panel.Search.Properties.Resources.ZoomHS;
            this.mTSBRefresh.ImageTransparentColor = System.Drawing.Color.Black;
            this.mTSBRefresh.Name = "mTSBRefresh";
            this.mTSBRefresh.Size = new System.Drawing.Size(23, 27);
            this.mTSBRefresh.ToolTipText = "Search again";
            this.mTSBRefresh.Click += new System.EventHandler(this.mTSBRefresh_Click);
            // 
            // mTSBCancel
            // 
            this.mTSBCancel.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.mTSBCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBCancel.Image = global::Studio.View.Panel.Search.Properties.Resources.StopHS;
            this.mTSBCancel.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCancel.Name = "mTSBCancel";
            this.mTSBCancel.Size = new System.Drawing.Size(23, 27);
            this.mTSBCancel.Text = "Cancel";
            this.mTSBCancel.ToolTipText = "Cancel search";
            this.mTSBCancel.Click += new System.EventHandler(this.mTSBCancel_Click);
            // 
            // mTSProgressBar
            // 
            this.mTSProgressBar.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.mTSProgressBar.Margin = new System.Windows.Forms.Padding(1, 5, 1, 5);
            this.mTSProgressBar.Name = "mTSProgressBar";
            this.mTSProgressBar.Size = new System.Drawing.Size(100, 20);
            this.mTSProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            // 
            // imageListSmall
            // 
            this.imageListSmall.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListSmall.ImageStream")));
            this.imageListSmall.TransparentColor = System.Drawing.Color.Fuchsia;
            this.imageListSmall.Images.SetKeyName(0, "Go");
            this.imageListSmall.Images.SetKeyName(1, "Voltage");
            this.imageListSmall.Images.SetKeyName(2, "Bay");
            this.imageListSmall.Images.SetKeyName(3, "Substation");
            this.imageListSmall.Images.SetKeyName(4, "System");
            this.imageListSmall.Images.SetKeyName(5, "File");
            this.imageListSmall.Images.SetKeyName(6, "Folder");
            // 
            // listView
            // 
            this.listView.AllowColumnReorder = true;
            this.listView.BackgroundImage = global::Studio.View.Panel.Search.Properties.Resources.Search;
            this.listView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.listView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeaderType,
            this.columnHeaderObject,
            this.columnHeaderDescription,
            this.columnHeaderStorage,
            this.columnHeaderPath});
            this.listView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listView.FullRowSelect = true;
            this.listView.GridLines = true;
            this.listView.HideSelection = false;
            this.listView.LabelWrap = false;
            this.listView.Location = new System.Drawing.Point(0, 34);
            this.listView.Margin = new System.Windows.Forms.Padding(0);
            this.listView.MultiSelect = false;
            this.listView.Name = "listView";
            this.listView.ShowGroups = false;
            this.listView.Size = new System.Drawing.Size(809, 197);
            this.listView.SmallImageList = this.imageListSmall;
            this.listView.TabIndex = 1;
            this.listView.UseCompatibleStateImageBehavior = false;
            this.listView.View = System.Windows.Forms.View.Details;
            this.listView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.listView_MouseDoubleClick);
            this.listView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listView_ColumnClick);
            // 
            // columnHeaderType
            // 
            this.columnHeaderType.Text = "Type";
            this.columnHeaderType.Width = 68;
            // 
            // columnHeaderObject
            // 
            this.columnHeaderObject.Text = "Object";
            this.columnHeaderObject.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeaderObject.Width = 85;
            // 
            // columnHeaderDescription
            // 
            this.columnHeaderDescription.Text = "Comment";
            this.columnHeaderDescription.Width = 145;
            // 
            // columnHeaderStorage
            // 
            this.columnHeaderStorage.Text = "Storage";
            this.columnHeaderStorage.Width = 68;
            // 
            // columnHeaderPath
            // 
            this.columnHeaderPath.Text = "Path";
            this.columnHeaderPath.Width = 68;
            // 
            // PanelSearch
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(809, 231);
            this.Controls.Add(this.listView);
            this.Controls.Add(this.toolStrip);
            this.DockAreas = WinFormsUI.Docking.DockAreas.Float | WinFormsUI.Docking.DockAreas.DockTop | WinFormsUI.Docking.DockAreas.DockBottom | WinFormsUI.Docking.DockAreas.Document;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.HideOnClose = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "PanelSearch";
            this.ShowHint = WinFormsUI.Docking.DockState.DockBottomAutoHide;
            this.TabText = "Search results";
            this.Text = "Search results";
            this.toolStrip.ResumeLayout(false);
            this.toolStrip.PerformLayout();
            this.ResumeLayout(false);

        }

        
        #endregion Component Designer generated code

        private Studio.View.Controls.CCListView listView;
        private System.Windows.Forms.ToolStrip toolStrip;
        private System.Windows.Forms.ImageList imageListSmall;
        private System.Windows.Forms.ToolStripTextBox mTSTBSearch;
        private System.Windows.Forms.ToolStripButton mTSBRefresh;
        private System.Windows.Forms.ColumnHeader columnHeaderType;
        private System.Windows.Forms.ColumnHeader columnHeaderObject;
        private System.Windows.Forms.ColumnHeader columnHeaderDescription;
        private System.Windows.Forms.ColumnHeader columnHeaderStorage;
        private System.Windows.Forms.ColumnHeader columnHeaderPath;
        private System.Windows.Forms.ToolStripProgressBar mTSProgressBar;
        private System.Windows.Forms.ToolStripButton mTSBCancel;
        private System.Windows.Forms.ToolStripLabel toolStripLabel1;
    }
}
