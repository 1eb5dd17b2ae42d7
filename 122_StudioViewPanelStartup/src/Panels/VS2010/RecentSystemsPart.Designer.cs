namespace Studio.View.Panel.Startup.Panels.VS2010
{
    partial class RecentSystemsPart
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

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mSeparator = new System.Windows.Forms.Panel();
            this.mTitleLabel = new System.Windows.Forms.Label();
            this.mRecentSystemsFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.mMRUItemContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mOpenSystemTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mOpenContainingFolderTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mContextMenuTSS = new System.Windows.Forms.ToolStripSeparator();
            this.mRemoveFromListTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mTableLayoutPanel.SuspendLayout();
            this.mMRUItemContextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.BackColor = System.Drawing.Color.Transparent;
            this.mTableLayoutPanel.ColumnCount = 2;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mTableLayoutPanel.Controls.Add(this.mSeparator, 1, 0);
            this.mTableLayoutPanel.Controls.Add(this.mTitleLabel, 0, 0);
            this.mTableLayoutPanel.Controls.Add(this.mRecentSystemsFlowLayoutPanel, 0, 2);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanel.ForeColor = System.Drawing.Color.White;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 3;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(349, 308);
            this.mTableLayoutPanel.TabIndex = 2;
            // 
            // mSeparator
            // 
            this.mSeparator.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparator.BackColor = System.Drawing.Color.Gainsboro;
            this.mSeparator.Location = new System.Drawing.Point(108, 6);
            this.mSeparator.Name = "mSeparator";
            this.mSeparator.Size = new System.Drawing.Size(238, 1);
            this.mSeparator.TabIndex = 15;
            // 
            // mTitleLabel
            // 
            this.mTitleLabel.AutoSize = true;
            this.mTitleLabel.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitleLabel.ForeColor = System.Drawing.Color.DarkGray;
            this.mTitleLabel.Location = new System.Drawing.Point(3, 0);
            this.mTitleLabel.Name = "mTitleLabel";
            this.mTitleLabel.Size = new System.Drawing.Size(99, 13);
            this.mTitleLabel.TabIndex = 2;
            this.mTitleLabel.Text = Melrovex.Globalization.LanguageResources.GetString("RecentSystems");
            this.mTitleLabel.UseMnemonic = false;
            // 
            // mRecentSystemsFlowLayoutPanel
            // 
            this.mRecentSystemsFlowLayoutPanel.AutoScroll = true;
            this.mRecentSystemsFlowLayoutPanel.AutoSize = true;
            this.mTableLayoutPanel.SetColumnSpan(this.mRecentSystemsFlowLayoutPanel, 2);
            this.mRecentSystemsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mRecentSystemsFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.mRecentSystemsFlowLayoutPanel.ForeColor = System.Drawing.SystemColors.ControlText;
            this.mRecentSystemsFlowLayoutPanel.Location = new System.Drawing.Point(3, 23);
            this.mRecentSystemsFlowLayoutPanel.Name = "mRecentSystemsFlowLayoutPanel";
            this.mRecentSystemsFlowLayoutPanel.Size = new System.Drawing.Size(343, 282);
            this.mRecentSystemsFlowLayoutPanel.TabIndex = 4;
            this.mRecentSystemsFlowLayoutPanel.WrapContents = false;
            this.mRecentSystemsFlowLayoutPanel.Scroll += new System.Windows.Forms.ScrollEventHandler(this.OnFlowLayoutPanelScroll);
            // 
            // mToolTip
            // 
            this.mToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            // 
            // mMRUItemContextMenuStrip
            // 
            this.mMRUItemContextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mOpenSystemTSMI,
            this.mOpenContainingFolderTSMI,
            this.mContextMenuTSS,
            this.mRemoveFromListTSMI});
            this.mMRUItemContextMenuStrip.Name = "mMRUItemContextMenuStrip";
            this.mMRUItemContextMenuStrip.Size = new System.Drawing.Size(188, 76);
            // 
            // mOpenSystemTSMI
            // 
            this.mOpenSystemTSMI.Image = global::Studio.View.Panel.Startup.Properties.Resources.System16;
            this.mOpenSystemTSMI.Name = "mOpenSystemTSMI";
            this.mOpenSystemTSMI.Size = new System.Drawing.Size(187, 22);
            this.mOpenSystemTSMI.Text = "Open System";
            this.mOpenSystemTSMI.Click += new System.EventHandler(this.OnOpenSystemClick);
            // 
            // mOpenContainingFolderTSMI
            // 
            this.mOpenContainingFolderTSMI.Image = global::Studio.View.Panel.Startup.Properties.Resources.Browse;
            this.mOpenContainingFolderTSMI.Name = "mOpenContainingFolderTSMI";
            this.mOpenContainingFolderTSMI.Size = new System.Drawing.Size(187, 22);
            this.mOpenContainingFolderTSMI.Text = "Open Containing Folder";
            this.mOpenContainingFolderTSMI.Click += new System.EventHandler(this.OnOpenContainingFolderClick);
            // 
            // mContextMenuTSS
            // 
            this.mContextMenuTSS.Name = "mContextMenuTSS";
            this.mContextMenuTSS.Size = new System.Drawing.Size(184, 6);
            // 
            // mRemoveFromListTSMI
            // 
            this.mRemoveFromListTSMI.Name = "mRemoveFromListTSMI";
            this.mRemoveFromListTSMI.Size = new System.Drawing.Size(187, 22);
            this.mRemoveFromListTSMI.Text = "Remove From List";
            this.mRemoveFromListTSMI.Click += new System.EventHandler(this.OnRemoveFromListClick);
            // 
            // RecentSystemsPart
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.mTableLayoutPanel);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "RecentSystemsPart";
            this.Size = new System.Drawing.Size(349, 308);
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.mMRUItemContextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel mTableLayoutPanel;
        private System.Windows.Forms.Label mTitleLabel;
        private System.Windows.Forms.FlowLayoutPanel mRecentSystemsFlowLayoutPanel;
        private System.Windows.Forms.Panel mSeparator;
        private System.Windows.Forms.ToolTip mToolTip;
        private System.Windows.Forms.ContextMenuStrip mMRUItemContextMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem mOpenSystemTSMI;
        private System.Windows.Forms.ToolStripMenuItem mOpenContainingFolderTSMI;
        private System.Windows.Forms.ToolStripMenuItem mRemoveFromListTSMI;
        private System.Windows.Forms.ToolStripSeparator mContextMenuTSS;
    }
}
