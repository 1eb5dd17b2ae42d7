namespace TORVATRA.Wizard.Pages.AddRemove
{
    partial class AddSelectSourcePage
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
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.mAddSelectSourceLabel = new System.Windows.Forms.Label();
            this.mWelcomeDescriptionLabel = new System.Windows.Forms.Label();
            this.mServerSiteDescription = new System.Windows.Forms.Label();
            this.mLocalFolderDescription = new System.Windows.Forms.Label();
            this.mCDDescription = new System.Windows.Forms.Label();
            this.mServerRadioButton = new System.Windows.Forms.RadioButton();
            this.mLocalFolderRadioButton = new System.Windows.Forms.RadioButton();
            this.mCdRadioButton = new System.Windows.Forms.RadioButton();
            this.mLocalFolderPathTextBox = new System.Windows.Forms.TextBox();
            this.mLocalFolderBrowseButton = new System.Windows.Forms.Button();
            this.mComboButtonToolStrip = new System.Windows.Forms.ToolStrip();
            this.mCdComboButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mRefreshButton = new System.Windows.Forms.ToolStripButton();
            this.mAdvancedButton = new System.Windows.Forms.Button();
            this.mComboBoxServerNames = new System.Windows.Forms.ComboBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mTemplateDescription = new System.Windows.Forms.Label();
            this.mComboBoxTemplates = new System.Windows.Forms.ComboBox();
            this.mTemplateRadioButton = new System.Windows.Forms.RadioButton();
            this.mComboButtonToolStrip.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mAddSelectSourceLabel
            // 
            this.mAddSelectSourceLabel.AutoEllipsis = true;
            this.mAddSelectSourceLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mAddSelectSourceLabel, 5);
            this.mAddSelectSourceLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mAddSelectSourceLabel.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mAddSelectSourceLabel.Location = new System.Drawing.Point(23, 0);
            this.mAddSelectSourceLabel.Name = "mAddSelectSourceLabel";
            this.mAddSelectSourceLabel.Size = new System.Drawing.Size(819, 23);
            this.mAddSelectSourceLabel.TabIndex = 11;
            this.mAddSelectSourceLabel.Text = "Add Data Models - Select Source";
            this.mAddSelectSourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // mWelcomeDescriptionLabel
            // 
            this.mWelcomeDescriptionLabel.AutoEllipsis = true;
            this.mWelcomeDescriptionLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mWelcomeDescriptionLabel, 5);
            this.mWelcomeDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mWelcomeDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mWelcomeDescriptionLabel.Location = new System.Drawing.Point(23, 23);
            this.mWelcomeDescriptionLabel.Name = "mWelcomeDescriptionLabel";
            this.mWelcomeDescriptionLabel.Size = new System.Drawing.Size(819, 16);
            this.mWelcomeDescriptionLabel.TabIndex = 12;
            this.mWelcomeDescriptionLabel.Text = "Select data model source. After clicking 'Next' the application will download the data models, this may take a while.";
            // 
            // mServerSiteDescription
            // 
            this.mServerSiteDescription.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mServerSiteDescription.AutoEllipsis = true;
            this.mServerSiteDescription.AutoSize = true;
            this.mServerSiteDescription.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mServerSiteDescription.Location = new System.Drawing.Point(187, 204);
            this.mServerSiteDescription.Name = "mFTPSiteDescription";
            this.mServerSiteDescription.Size = new System.Drawing.Size(240, 16);
            this.mServerSiteDescription.TabIndex = 25;
            this.mServerSiteDescription.Text = "Please provide HTTP(S) or FTP address:";
            this.mServerSiteDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mLocalFolderDescription
            // 
            this.mLocalFolderDescription.AutoEllipsis = true;
            this.mLocalFolderDescription.AutoSize = true;
            this.mLocalFolderDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLocalFolderDescription.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLocalFolderDescription.Location = new System.Drawing.Point(187, 132);
            this.mLocalFolderDescription.Name = "mLocalFolderDescription";
            this.mLocalFolderDescription.Size = new System.Drawing.Size(551, 16);
            this.mLocalFolderDescription.TabIndex = 24;
            this.mLocalFolderDescription.Text = "Please select a local folder from whitch to add data models:";
            this.mLocalFolderDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mCDDescription
            // 
            this.mCDDescription.AutoEllipsis = true;
            this.mCDDescription.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mCDDescription, 3);
            this.mCDDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCDDescription.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCDDescription.Location = new System.Drawing.Point(187, 60);
            this.mCDDescription.Name = "mCDDescription";
            this.mCDDescription.Size = new System.Drawing.Size(655, 16);
            this.mCDDescription.TabIndex = 23;
            this.mCDDescription.Text = "To add data models from a disc, please select the drive with Tortenor Studio installation CD:";
            this.mCDDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mServerRadioButton
            // 
            this.mServerRadioButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mServerRadioButton.AutoSize = true;
            this.mServerRadioButton.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mServerRadioButton.Image = global::TORVATRA.Properties.Resources.FTP;
            this.mServerRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mServerRadioButton.Location = new System.Drawing.Point(43, 207);
            this.mServerRadioButton.MinimumSize = new System.Drawing.Size(0, 45);
            this.mServerRadioButton.Name = "mFTPSiteRadioButton";
            this.tableLayoutPanel1.SetRowSpan(this.mServerRadioButton, 2);
            this.mServerRadioButton.Size = new System.Drawing.Size(138, 45);
            this.mServerRadioButton.TabIndex = 22;
            this.mServerRadioButton.Text = "HTTP(S)/FTP";
            this.mServerRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mServerRadioButton.UseVisualStyleBackColor = true;
            this.mServerRadioButton.CheckedChanged += new System.EventHandler(this.SourceChanged);
            // 
            // mLocalFolderRadioButton
            // 
            this.mLocalFolderRadioButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mLocalFolderRadioButton.AutoSize = true;
            this.mLocalFolderRadioButton.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLocalFolderRadioButton.Image = global::TORVATRA.Properties.Resources.FolderOpen;
            this.mLocalFolderRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mLocalFolderRadioButton.Location = new System.Drawing.Point(43, 135);
            this.mLocalFolderRadioButton.MinimumSize = new System.Drawing.Size(0, 45);
            this.mLocalFolderRadioButton.Name = "mLocalFolderRadioButton";
            this.tableLayoutPanel1.SetRowSpan(this.mLocalFolderRadioButton, 2);
            this.mLocalFolderRadioButton.Size = new System.Drawing.Size(133, 45);
            this.mLocalFolderRadioButton.TabIndex = 21;
            this.mLocalFolderRadioButton.Text = "&Local folder";
            this.mLocalFolderRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mLocalFolderRadioButton.UseVisualStyleBackColor = true;
            this.mLocalFolderRadioButton.CheckedChanged += new System.EventHandler(this.SourceChanged);
            // 
            // mCdRadioButton
            // 
            this.mCdRadioButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mCdRadioButton.AutoSize = true;
            this.mCdRadioButton.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCdRadioButton.Image = global::TORVATRA.Properties.Resources.cd32x32;
            this.mCdRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mCdRadioButton.Location = new System.Drawing.Point(43, 63);
            this.mCdRadioButton.MinimumSize = new System.Drawing.Size(0, 45);
            this.mCdRadioButton.Name = "mCDRadioButton";
            this.tableLayoutPanel1.SetRowSpan(this.mCdRadioButton, 2);
            this.mCdRadioButton.Size = new System.Drawing.Size(110, 45);
            this.mCdRadioButton.TabIndex = 20;
            this.mCdRadioButton.Text = "C&D-ROM";
            this.mCdRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mCdRadioButton.UseVisualStyleBackColor = true;
            this.mCdRadioButton.CheckedChanged += new System.EventHandler(this.SourceChanged);
            // 
            // mLocalFolderPathTextBox
            // 
            this.mLocalFolderPathTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mLocalFolderPathTextBox.Enabled = false;
            this.mLocalFolderPathTextBox.Location = new System.Drawing.Point(187, 155);
            this.mLocalFolderPathTextBox.Name = "mLocalFolderPathTextBox";
            this.mLocalFolderPathTextBox.ReadOnly = true;
            this.mLocalFolderPathTextBox.Size = new System.Drawing.Size(551, 21);
            this.mLocalFolderPathTextBox.TabIndex = 30;
            this.mLocalFolderPathTextBox.TextChanged += new System.EventHandler(this.mLocalFolderPathTextBox_TextChanged);
            // 
            // mLocalFolderBrowseButton
            // 
            this.mLocalFolderBrowseButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mLocalFolderBrowseButton.AutoSize = true;
            this.mLocalFolderBrowseButton.BackColor = System.Drawing.SystemColors.Control;
            this.mLocalFolderBrowseButton.Enabled = false;
            this.mLocalFolderBrowseButton.Location = new System.Drawing.Point(761, 152);
            this.mLocalFolderBrowseButton.Name = "mLocalFolderBrowseButton";
            this.mLocalFolderBrowseButton.Size = new System.Drawing.Size(81, 27);
            this.mLocalFolderBrowseButton.TabIndex = 29;
            this.mLocalFolderBrowseButton.Text = "B&rowse...";
            this.mLocalFolderBrowseButton.UseVisualStyleBackColor = true;
            this.mLocalFolderBrowseButton.Click += new System.EventHandler(this.OnLocalFolderBrowseButtonClick);
            // 
            // mComboButtonToolStrip
            // 
            this.mComboButtonToolStrip.Dock = System.Windows.Forms.DockStyle.None;
            this.mComboButtonToolStrip.Enabled = false;
            this.mComboButtonToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mComboButtonToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mCdComboButton,
            this.toolStripSeparator1,
            this.mRefreshButton});
            this.mComboButtonToolStrip.Location = new System.Drawing.Point(187, 79);
            this.mComboButtonToolStrip.Margin = new System.Windows.Forms.Padding(3, 3, 0, 0);
            this.mComboButtonToolStrip.Name = "mComboButtonToolStrip";
            this.mComboButtonToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            this.mComboButtonToolStrip.Size = new System.Drawing.Size(120, 25);
            this.mComboButtonToolStrip.TabIndex = 28;
            this.mComboButtonToolStrip.TabStop = true;
            // 
            // mCdComboButton
            // 
            this.mCdComboButton.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCdComboButton.Image = global::TORVATRA.Properties.Resources.cd32x32;
            this.mCdComboButton.Name = "mCDComboButton";
            this.mCdComboButton.Size = new System.Drawing.Size(88, 22);
            this.mCdComboButton.Text = "< drive >";
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // mRefreshButton
            // 
            this.mRefreshButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mRefreshButton.Image = global::TORVATRA.Properties.Resources.cmdButtonR;
            this.mRefreshButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mRefreshButton.Name = "mRefreshButton";
            this.mRefreshButton.Size = new System.Drawing.Size(23, 22);
            this.mRefreshButton.Tag = "";
            this.mRefreshButton.Text = "Refresh";
            this.mRefreshButton.ToolTipText = "Refresh drives";
            this.mRefreshButton.Click += new System.EventHandler(this.OnRefreshButtonClick);
            // 
            // mAdvancedButton
            // 
            this.mAdvancedButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mAdvancedButton.AutoSize = true;
            this.mAdvancedButton.BackColor = System.Drawing.SystemColors.Control;
            this.mAdvancedButton.Enabled = false;
            this.mAdvancedButton.Location = new System.Drawing.Point(761, 224);
            this.mAdvancedButton.Name = "mFTPTestButton";
            this.mAdvancedButton.Size = new System.Drawing.Size(81, 27);
            this.mAdvancedButton.TabIndex = 31;
            this.mAdvancedButton.Text = "&Advanced";
            this.mAdvancedButton.UseVisualStyleBackColor = true;
            this.mAdvancedButton.Click += new System.EventHandler(this.OnFTPTestButtonClick);
            // 
            // mComboBoxServerNames
            // 
            this.mComboBoxServerNames.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mComboBoxServerNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mComboBoxServerNames.FormattingEnabled = true;
            this.mComboBoxServerNames.Location = new System.Drawing.Point(187, 227);
            this.mComboBoxServerNames.Name = "mComboBoxServerNames";
            this.mComboBoxServerNames.Size = new System.Drawing.Size(551, 21);
            this.mComboBoxServerNames.TabIndex = 32;
            this.mComboBoxServerNames.SelectedIndexChanged += new System.EventHandler(this.OnComboBoxServerNamesSelectedIndexChanged);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 7;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 17F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 9F));
            this.tableLayoutPanel1.Controls.Add(this.mWelcomeDescriptionLabel, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mAdvancedButton, 5, 10);
            this.tableLayoutPanel1.Controls.Add(this.mComboBoxServerNames, 3, 10);
            this.tableLayoutPanel1.Controls.Add(this.mAddSelectSourceLabel, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mCdRadioButton, 2, 3);
            this.tableLayoutPanel1.Controls.Add(this.mServerSiteDescription, 3, 9);
            this.tableLayoutPanel1.Controls.Add(this.mLocalFolderBrowseButton, 5, 7);
            this.tableLayoutPanel1.Controls.Add(this.mServerRadioButton, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.mComboButtonToolStrip, 3, 4);
            this.tableLayoutPanel1.Controls.Add(this.mLocalFolderPathTextBox, 3, 7);
            this.tableLayoutPanel1.Controls.Add(this.mCDDescription, 3, 3);
            this.tableLayoutPanel1.Controls.Add(this.mLocalFolderRadioButton, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.mLocalFolderDescription, 3, 6);
            this.tableLayoutPanel1.Controls.Add(this.mTemplateDescription, 3, 12);
            this.tableLayoutPanel1.Controls.Add(this.mComboBoxTemplates, 3, 13);
            this.tableLayoutPanel1.Controls.Add(this.mTemplateRadioButton, 2, 12);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 131);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 15;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(854, 369);
            this.tableLayoutPanel1.TabIndex = 33;
            // 
            // mTemplateDescription
            // 
            this.mTemplateDescription.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mTemplateDescription.AutoEllipsis = true;
            this.mTemplateDescription.AutoSize = true;
            this.mTemplateDescription.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.mTemplateDescription.Location = new System.Drawing.Point(187, 276);
            this.mTemplateDescription.Name = "mTemplateDescription";
            this.mTemplateDescription.Size = new System.Drawing.Size(113, 16);
            this.mTemplateDescription.TabIndex = 33;
            this.mTemplateDescription.Text = "Select a template:";
            // 
            // mComboBoxTemplates
            // 
            this.mComboBoxTemplates.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mComboBoxTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mComboBoxTemplates.FormattingEnabled = true;
            this.mComboBoxTemplates.Location = new System.Drawing.Point(187, 299);
            this.mComboBoxTemplates.Name = "mComboBoxTemplates";
            this.mComboBoxTemplates.Size = new System.Drawing.Size(551, 21);
            this.mComboBoxTemplates.TabIndex = 35;
            this.mComboBoxTemplates.SelectedIndexChanged += new System.EventHandler(this.OnComboTemplatesNamesSelectedIndexChanged);
            // 
            // mTemplateRadioButton
            // 
            this.mTemplateRadioButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mTemplateRadioButton.AutoSize = true;
            this.mTemplateRadioButton.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTemplateRadioButton.Image = global::TORVATRA.Properties.Resources.template;
            this.mTemplateRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mTemplateRadioButton.Location = new System.Drawing.Point(43, 279);
            this.mTemplateRadioButton.MinimumSize = new System.Drawing.Size(0, 45);
            this.mTemplateRadioButton.Name = "mTemplateRadioButton";
            this.tableLayoutPanel1.SetRowSpan(this.mTemplateRadioButton, 2);
            this.mTemplateRadioButton.Size = new System.Drawing.Size(117, 45);
            this.mTemplateRadioButton.TabIndex = 37;
            this.mTemplateRadioButton.Text = "Template";
            this.mTemplateRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mTemplateRadioButton.UseVisualStyleBackColor = true;
            this.mTemplateRadioButton.CheckedChanged += new System.EventHandler(this.SourceChanged);
            // 
            // AddSelectSourcePage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "AddSelectSourcePage";
            this.NextVisible = true;
            this.Padding = new System.Windows.Forms.Padding(0, 131, 0, 0);
            this.Size = new System.Drawing.Size(854, 500);
            this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
            this.mComboButtonToolStrip.ResumeLayout(false);
            this.mComboButtonToolStrip.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label mAddSelectSourceLabel;
        private System.Windows.Forms.Label mWelcomeDescriptionLabel;
        private System.Windows.Forms.Label mServerSiteDescription;
        private System.Windows.Forms.Label mLocalFolderDescription;
        private System.Windows.Forms.Label mCDDescription;
        private System.Windows.Forms.RadioButton mServerRadioButton;
        private System.Windows.Forms.RadioButton mLocalFolderRadioButton;
        private System.Windows.Forms.RadioButton mCdRadioButton;
        private System.Windows.Forms.TextBox mLocalFolderPathTextBox;
        private System.Windows.Forms.Button mLocalFolderBrowseButton;
        private System.Windows.Forms.ToolStrip mComboButtonToolStrip;
        private System.Windows.Forms.ToolStripDropDownButton mCdComboButton;
        private System.Windows.Forms.Button mAdvancedButton;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton mRefreshButton;
        private System.Windows.Forms.ComboBox mComboBoxServerNames;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label mTemplateDescription;
        private System.Windows.Forms.ComboBox mComboBoxTemplates;
        private System.Windows.Forms.RadioButton mTemplateRadioButton;
    }
}
