namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
    using System.ComponentModel;
    using System.Windows.Forms;

    /// <summary>
    /// A dialog to browse, extract and delete files on the device
    /// </summary>
    public partial class DialogDeviceDownloadExtPlatform
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DialogDeviceDownloadExtPlatform));
            this.mMainTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.mCloseWindowButton = new System.Windows.Forms.Button();
            this.mDeleteSelectedFilesButton = new System.Windows.Forms.Button();
            this.mExtractSelectedFilesButton = new System.Windows.Forms.Button();
            this.ExplorerListView = new System.Windows.Forms.ListView();
            this.DescriptionColumnHeader = new System.Windows.Forms.ColumnHeader();
            this.FileSizeColumnHeader = new System.Windows.Forms.ColumnHeader();
            this.DateColumnHeader = new System.Windows.Forms.ColumnHeader();
            this.DownloadIconImageList = new System.Windows.Forms.ImageList(this.components);
            this.mMainTableLayoutPanel.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mMainTableLayoutPanel
            // 
            this.mMainTableLayoutPanel.ColumnCount = 1;
            this.mMainTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mMainTableLayoutPanel.Controls.Add(this.panel1, 0, 1);
            this.mMainTableLayoutPanel.Controls.Add(this.ExplorerListView, 0, 0);
            this.mMainTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mMainTableLayoutPanel.Location = new System.Drawing.Point(9, 9);
            this.mMainTableLayoutPanel.Name = "mMainTableLayoutPanel";
            this.mMainTableLayoutPanel.RowCount = 2;
            this.mMainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mMainTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45F));
            this.mMainTableLayoutPanel.Size = new System.Drawing.Size(728, 424);
            this.mMainTableLayoutPanel.TabIndex = 0;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.mCloseWindowButton);
            this.panel1.Controls.Add(this.mDeleteSelectedFilesButton);
            this.panel1.Controls.Add(this.mExtractSelectedFilesButton);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(3, 382);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(722, 39);
            this.panel1.TabIndex = 2;
            // 
            // mCloseWindowButton
            // 
            this.mCloseWindowButton.Dock = System.Windows.Forms.DockStyle.Right;
            this.mCloseWindowButton.Location = new System.Drawing.Point(552, 0);
            this.mCloseWindowButton.Name = "mCloseWindowButton";
            this.mCloseWindowButton.Size = new System.Drawing.Size(170, 39);
            this.mCloseWindowButton.TabIndex = 3;
            this.mCloseWindowButton.Text = "&Close";
            this.mCloseWindowButton.UseVisualStyleBackColor = true;
            this.mCloseWindowButton.Click += new System.EventHandler(this.mCloseWindowButton_Click);
            // 
            // mDeleteSelectedFilesButton
            // 
            this.mDeleteSelectedFilesButton.Dock = System.Windows.Forms.DockStyle.Left;
            this.mDeleteSelectedFilesButton.Enabled = false;
            this.mDeleteSelectedFilesButton.Location = new System.Drawing.Point(170, 0);
            this.mDeleteSelectedFilesButton.Name = "mDeleteSelectedFilesButton";
            this.mDeleteSelectedFilesButton.Size = new System.Drawing.Size(170, 39);
            this.mDeleteSelectedFilesButton.TabIndex = 2;
            this.mDeleteSelectedFilesButton.Text = "&Delete Selected Files";
            this.mDeleteSelectedFilesButton.UseVisualStyleBackColor = true;
            this.mDeleteSelectedFilesButton.Click += new System.EventHandler(this.mDeleteSelectedFilesButton_Click);
            // 
            // mExtractSelectedFilesButton
            // 
            this.mExtractSelectedFilesButton.Dock = System.Windows.Forms.DockStyle.Left;
            this.mExtractSelectedFilesButton.Enabled = false;
            this.mExtractSelectedFilesButton.Location = new System.Drawing.Point(0, 0);
            this.mExtractSelectedFilesButton.Name = "mExtractSelectedFilesButton";
            this.mExtractSelectedFilesButton.Size = new System.Drawing.Size(170, 39);
            this.mExtractSelectedFilesButton.TabIndex = 1;
            this.mExtractSelectedFilesButton.Text = "&Extract Selected Files";
            this.mExtractSelectedFilesButton.UseVisualStyleBackColor = true;
            this.mExtractSelectedFilesButton.Click += new System.EventHandler(this.mExtractSelectedFilesButton_Click);
            // 
            // ExplorerListView
            // 
            this.ExplorerListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.DescriptionColumnHeader,
            this.FileSizeColumnHeader,
            this.DateColumnHeader});
            this.ExplorerListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ExplorerListView.FullRowSelect = true;
            this.ExplorerListView.HideSelection = false;
            this.ExplorerListView.Location = new System.Drawing.Point(3, 3);
            this.ExplorerListView.Name = "ExplorerListView";
            this.ExplorerListView.Size = new System.Drawing.Size(722, 373);
            this.ExplorerListView.SmallImageList = this.DownloadIconImageList;
            this.ExplorerListView.TabIndex = 4;
            this.ExplorerListView.UseCompatibleStateImageBehavior = false;
            this.ExplorerListView.View = System.Windows.Forms.View.Details;
            this.ExplorerListView.ItemActivate += new System.EventHandler(this.ExplorerListView_ItemActivate);
            this.ExplorerListView.SelectedIndexChanged += new System.EventHandler(this.ExplorerListView_SelectedIndexChanged);
            this.ExplorerListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.ExplorerListView_ColumnClick);
            // 
            // DescriptionColumnHeader
            // 
            this.DescriptionColumnHeader.Text = "Description";
            this.DescriptionColumnHeader.Width = 350;
            // 
            // FileSizeColumnHeader
            // 
            this.FileSizeColumnHeader.Text = "File size";
            this.FileSizeColumnHeader.Width = 180;
            // 
            // DateColumnHeader
            // 
            this.DateColumnHeader.Text = "Date";
            this.DateColumnHeader.Width = 180;
            // 
            // DownloadIconImageList
            // 
            this.DownloadIconImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("DownloadIconImageList.ImageStream")));
            this.DownloadIconImageList.TransparentColor = System.Drawing.Color.Transparent;
            this.DownloadIconImageList.Images.SetKeyName(0, "file.png");
            this.DownloadIconImageList.Images.SetKeyName(1, "folder.png");
            this.DownloadIconImageList.Images.SetKeyName(2, "up.png");
            // 
            // DialogDeviceDownloadExtPlatform
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(746, 442);
            this.ControlBox = false;
            this.Controls.Add(this.mMainTableLayoutPanel);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(762, 458);
            this.Name = "DialogDeviceDownloadExtPlatform";
            this.Padding = new System.Windows.Forms.Padding(9);
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Custom/Default files";
            this.Shown += new System.EventHandler(this.DialogDeviceDownloadExtPlatform_Shown);
            this.mMainTableLayoutPanel.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel mMainTableLayoutPanel;
        private System.Windows.Forms.Panel panel1;
        protected System.Windows.Forms.Button mDeleteSelectedFilesButton;
        protected System.Windows.Forms.Button mExtractSelectedFilesButton;
        protected System.Windows.Forms.Button mCloseWindowButton;
        private System.Windows.Forms.ListView ExplorerListView;
        private System.Windows.Forms.ColumnHeader DescriptionColumnHeader;
        private System.Windows.Forms.ColumnHeader FileSizeColumnHeader;
        private System.Windows.Forms.ColumnHeader DateColumnHeader;
        private System.Windows.Forms.ImageList DownloadIconImageList;
    }
}
