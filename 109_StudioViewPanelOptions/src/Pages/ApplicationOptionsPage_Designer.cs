/*
 * Builds the page's layout as a four-column, seven-row table. It holds an info icon and label, a
 * "General" separator, and a top-down, non-wrapping flow panel with the ten option check boxes.
 * Below these are an "Advanced" separator, a read-only text box for the systems folder and its
 * Browse button. Each check box sends CheckedChanged to OnCheckedChanged, and the button sends
 * Click to OnSystemsPathBrowse.
 */
namespace Studio.View.Panel.Options.Pages
{
    partial class ApplicationOptionsPage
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
            // InitializeComponent never assigns components, so it stays null here, and the child
            // controls are disposed through base.Dispose.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mCBShowStartPageAtStartup = new System.Windows.Forms.CheckBox();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mSystemsPathBrowseButton = new System.Windows.Forms.Button();
            this.mFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mCBCloseStartPageAfterSystemLoad = new System.Windows.Forms.CheckBox();
            this.mCBRestoreProject = new System.Windows.Forms.CheckBox();
            this.mCBSupportPredefinedConn = new System.Windows.Forms.CheckBox();
            this.mCBDisplaySuccessConfirm = new System.Windows.Forms.CheckBox();
            this.mCBValidateAgainstSclSchema = new System.Windows.Forms.CheckBox();
            this.mCBPromptBeforeClosing = new System.Windows.Forms.CheckBox();
            this.mCBPromptIfVerificationFail = new System.Windows.Forms.CheckBox();
            this.mCBShowDisclaimer = new System.Windows.Forms.CheckBox();
            this.mCBActivateSafeRepository = new System.Windows.Forms.CheckBox();
            this.mSystemsDefaultPathTextBox = new System.Windows.Forms.TextBox();
            this.mNameLabel = new System.Windows.Forms.Label();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.mSeparatorDefaultFolders = new Studio.View.Controls.CCSeparator();
            this.mSeparatorGeneral = new Studio.View.Controls.CCSeparator();
            this.mTableLayoutPanel.SuspendLayout();
            this.mFlowLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // mCBShowStartPageAtStartup
            // 
            this.mCBShowStartPageAtStartup.AutoSize = true;
            this.mCBShowStartPageAtStartup.BackColor = System.Drawing.Color.Transparent;
            this.mCBShowStartPageAtStartup.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBShowStartPageAtStartup.Location = new System.Drawing.Point(3, 3);
            this.mCBShowStartPageAtStartup.Name = "mCBShowStartPageAtStartup";
            this.mCBShowStartPageAtStartup.Size = new System.Drawing.Size(232, 17);
            this.mCBShowStartPageAtStartup.TabIndex = 2;
            this.mCBShowStartPageAtStartup.Text = "Show Start Page at Tortenor Studio startup";
            this.mCBShowStartPageAtStartup.UseVisualStyleBackColor = true;
            this.mCBShowStartPageAtStartup.Visible = false;
            this.mCBShowStartPageAtStartup.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 4;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mTableLayoutPanel.Controls.Add(this.mSystemsPathBrowseButton, 2, 5);
            this.mTableLayoutPanel.Controls.Add(this.mFlowLayoutPanel, 1, 2);
            this.mTableLayoutPanel.Controls.Add(this.mSystemsDefaultPathTextBox, 1, 5);
            this.mTableLayoutPanel.Controls.Add(this.mNameLabel, 1, 4);
            this.mTableLayoutPanel.Controls.Add(this.mInfoLabel, 0, 0);
            this.mTableLayoutPanel.Controls.Add(this.mPictureBox, 0, 0);
            this.mTableLayoutPanel.Controls.Add(this.mSeparatorDefaultFolders, 0, 3);
            this.mTableLayoutPanel.Controls.Add(this.mSeparatorGeneral, 0, 1);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 7;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(476, 448);
            this.mTableLayoutPanel.TabIndex = 0;
            // 
            // mSystemsPathBrowseButton
            // 
            this.mSystemsPathBrowseButton.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.mSystemsPathBrowseButton.AutoSize = true;
            this.mSystemsPathBrowseButton.BackColor = System.Drawing.SystemColors.Control;
            this.mSystemsPathBrowseButton.Location = new System.Drawing.Point(402, 358);
            this.mSystemsPathBrowseButton.Name = "mSystemsPathBrowseButton";
            this.mSystemsPathBrowseButton.Size = new System.Drawing.Size(64, 23);
            this.mSystemsPathBrowseButton.TabIndex = 9;
            this.mSystemsPathBrowseButton.Text = "Browse...";
            this.mSystemsPathBrowseButton.UseVisualStyleBackColor = true;
            this.mSystemsPathBrowseButton.Click += new System.EventHandler(this.OnSystemsPathBrowse);
            // 
            // mFlowLayoutPanel
            // 
            this.mFlowLayoutPanel.AutoScroll = true;
            this.mFlowLayoutPanel.AutoSize = true;
            this.mFlowLayoutPanel.Controls.Add(this.mCBShowStartPageAtStartup);
            this.mFlowLayoutPanel.Controls.Add(this.mCBCloseStartPageAfterSystemLoad);
            this.mFlowLayoutPanel.Controls.Add(this.mCBRestoreProject);
            this.mFlowLayoutPanel.Controls.Add(this.mCBSupportPredefinedConn);
            this.mFlowLayoutPanel.Controls.Add(this.mCBDisplaySuccessConfirm);
            this.mFlowLayoutPanel.Controls.Add(this.mCBValidateAgainstSclSchema);
            this.mFlowLayoutPanel.Controls.Add(this.mCBPromptBeforeClosing);
            this.mFlowLayoutPanel.Controls.Add(this.mCBPromptIfVerificationFail);
            this.mFlowLayoutPanel.Controls.Add(this.mCBShowDisclaimer);
            this.mFlowLayoutPanel.Controls.Add(this.mCBActivateSafeRepository);
            this.mFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.mFlowLayoutPanel.Location = new System.Drawing.Point(49, 80);
            this.mFlowLayoutPanel.Name = "mFlowLayoutPanel";
            this.mFlowLayoutPanel.Size = new System.Drawing.Size(347, 230);
            this.mFlowLayoutPanel.TabIndex = 13;
            this.mFlowLayoutPanel.WrapContents = false;
            // 
            // mCBCloseStartPageAfterSystemLoad
            // 
            this.mCBCloseStartPageAfterSystemLoad.AutoSize = true;
            this.mCBCloseStartPageAfterSystemLoad.BackColor = System.Drawing.Color.Transparent;
            this.mCBCloseStartPageAfterSystemLoad.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBCloseStartPageAfterSystemLoad.Location = new System.Drawing.Point(3, 26);
            this.mCBCloseStartPageAfterSystemLoad.Name = "mCBCloseStartPageAfterSystemLoad";
            this.mCBCloseStartPageAfterSystemLoad.Size = new System.Drawing.Size(194, 17);
            this.mCBCloseStartPageAfterSystemLoad.TabIndex = 12;
            this.mCBCloseStartPageAfterSystemLoad.Text = "Close Start Page after System load";
            this.mCBCloseStartPageAfterSystemLoad.UseVisualStyleBackColor = true;
            this.mCBCloseStartPageAfterSystemLoad.Visible = false;
            this.mCBCloseStartPageAfterSystemLoad.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBRestoreProject
            // 
            this.mCBRestoreProject.AutoSize = true;
            this.mCBRestoreProject.BackColor = System.Drawing.Color.Transparent;
            this.mCBRestoreProject.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBRestoreProject.Location = new System.Drawing.Point(3, 49);
            this.mCBRestoreProject.Name = "mCBRestoreProject";
            this.mCBRestoreProject.Size = new System.Drawing.Size(129, 17);
            this.mCBRestoreProject.TabIndex = 3;
            this.mCBRestoreProject.Text = "Restore project state";
            this.mCBRestoreProject.UseVisualStyleBackColor = true;
            this.mCBRestoreProject.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBSupportPredefinedConn
            // 
            this.mCBSupportPredefinedConn.AutoSize = true;
            this.mCBSupportPredefinedConn.BackColor = System.Drawing.Color.Transparent;
            this.mCBSupportPredefinedConn.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBSupportPredefinedConn.Location = new System.Drawing.Point(3, 72);
            this.mCBSupportPredefinedConn.Name = "mCBSupportPredefinedConn";
            this.mCBSupportPredefinedConn.Size = new System.Drawing.Size(179, 17);
            this.mCBSupportPredefinedConn.TabIndex = 4;
            this.mCBSupportPredefinedConn.Text = "Support predefined connections";
            this.mCBSupportPredefinedConn.UseVisualStyleBackColor = true;
            this.mCBSupportPredefinedConn.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBDisplaySuccessConfirm
            // 
            this.mCBDisplaySuccessConfirm.AutoSize = true;
            this.mCBDisplaySuccessConfirm.BackColor = System.Drawing.Color.Transparent;
            this.mCBDisplaySuccessConfirm.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mCBDisplaySuccessConfirm.Location = new System.Drawing.Point(3, 95);
            this.mCBDisplaySuccessConfirm.Name = "mCBDisplaySuccessConfirm";
            this.mCBDisplaySuccessConfirm.Size = new System.Drawing.Size(258, 17);
            this.mCBDisplaySuccessConfirm.TabIndex = 5;
            this.mCBDisplaySuccessConfirm.Text = "Display confirmation of successful file operations";
            this.mCBDisplaySuccessConfirm.UseVisualStyleBackColor = true;
            this.mCBDisplaySuccessConfirm.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBValidateAgainstSclSchema
            // 
            this.mCBValidateAgainstSclSchema.AutoSize = true;
            this.mCBValidateAgainstSclSchema.Location = new System.Drawing.Point(3, 118);
            this.mCBValidateAgainstSclSchema.Name = "mCBValidateAgainstSclSchema";
            this.mCBValidateAgainstSclSchema.Size = new System.Drawing.Size(254, 17);
            this.mCBValidateAgainstSclSchema.TabIndex = 10;
            this.mCBValidateAgainstSclSchema.Text = "Validate against schema when opening SCL files";
            this.mCBValidateAgainstSclSchema.UseVisualStyleBackColor = true;
            this.mCBValidateAgainstSclSchema.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBPromptBeforeClosing
            // 
            this.mCBPromptBeforeClosing.AutoSize = true;
            this.mCBPromptBeforeClosing.Location = new System.Drawing.Point(3, 141);
            this.mCBPromptBeforeClosing.Name = "mCBPromptBeforeClosing";
            this.mCBPromptBeforeClosing.Size = new System.Drawing.Size(205, 17);
            this.mCBPromptBeforeClosing.TabIndex = 11;
            this.mCBPromptBeforeClosing.Text = "Prompt before closing Tortenor Studio";
            this.mCBPromptBeforeClosing.UseVisualStyleBackColor = true;
            this.mCBPromptBeforeClosing.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBPromptIfVerificationFail
            // 
            this.mCBPromptIfVerificationFail.AutoSize = true;
            this.mCBPromptIfVerificationFail.Location = new System.Drawing.Point(3, 164);
            this.mCBPromptIfVerificationFail.Name = "mCBPromptIfVerificationFail";
            this.mCBPromptIfVerificationFail.Size = new System.Drawing.Size(180, 17);
            this.mCBPromptIfVerificationFail.TabIndex = 13;
            this.mCBPromptIfVerificationFail.Text = "Prompt if System verification fail";
            this.mCBPromptIfVerificationFail.UseVisualStyleBackColor = true;
            this.mCBPromptIfVerificationFail.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBShowDisclaimer
            // 
            this.mCBShowDisclaimer.AutoSize = true;
            this.mCBShowDisclaimer.Location = new System.Drawing.Point(3, 187);
            this.mCBShowDisclaimer.Name = "mCBShowDisclaimer";
            this.mCBShowDisclaimer.Size = new System.Drawing.Size(188, 17);
            this.mCBShowDisclaimer.TabIndex = 15;
            this.mCBShowDisclaimer.Text = "Show disclaimer notice at start-up";
            this.mCBShowDisclaimer.UseVisualStyleBackColor = true;
            this.mCBShowDisclaimer.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mCBActivateSafeRepository
            // 
            this.mCBActivateSafeRepository.AutoSize = true;
            this.mCBActivateSafeRepository.Location = new System.Drawing.Point(3, 210);
            this.mCBActivateSafeRepository.Name = "mCBActivateSafeRepository";
            this.mCBActivateSafeRepository.Size = new System.Drawing.Size(193, 17);
            this.mCBActivateSafeRepository.TabIndex = 16;
            this.mCBActivateSafeRepository.Text = "Activate Safe Repository functions";
            this.mCBActivateSafeRepository.UseVisualStyleBackColor = true;
            this.mCBActivateSafeRepository.CheckedChanged += new System.EventHandler(this.OnCheckedChanged);
            // 
            // mSystemsDefaultPathTextBox
            // 
            this.mSystemsDefaultPathTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.mSystemsDefaultPathTextBox.Location = new System.Drawing.Point(49, 359);
            this.mSystemsDefaultPathTextBox.Name = "mSystemsDefaultPathTextBox";
            this.mSystemsDefaultPathTextBox.ReadOnly = true;
            this.mSystemsDefaultPathTextBox.Size = new System.Drawing.Size(347, 21);
            this.mSystemsDefaultPathTextBox.TabIndex = 8;
            // 
            // mNameLabel
            // 
            this.mNameLabel.AutoSize = true;
            this.mNameLabel.Location = new System.Drawing.Point(49, 342);
            this.mNameLabel.Name = "mNameLabel";
            this.mNameLabel.Size = new System.Drawing.Size(133, 13);
            this.mNameLabel.TabIndex = 7;
            this.mNameLabel.Text = "Default folder for &Systems";
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mInfoLabel.Location = new System.Drawing.Point(49, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(347, 48);
            this.mInfoLabel.TabIndex = 0;
            this.mInfoLabel.Text = "Here, you can setup application behaviour";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mInfoLabel.UseMnemonic = false;
            // 
            // mPictureBox
            // 
            this.mPictureBox.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mPictureBox.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.mPictureBox.Location = new System.Drawing.Point(7, 8);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(32, 32);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 10;
            this.mPictureBox.TabStop = false;
            // 
            // mSeparatorDefaultFolders
            // 
            this.mSeparatorDefaultFolders.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparatorDefaultFolders.BackColor = System.Drawing.Color.Transparent;
            this.mTableLayoutPanel.SetColumnSpan(this.mSeparatorDefaultFolders, 3);
            this.mSeparatorDefaultFolders.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mSeparatorDefaultFolders.LineColor = System.Drawing.Color.LightGray;
            this.mSeparatorDefaultFolders.LineThinness = 1F;
            this.mSeparatorDefaultFolders.Location = new System.Drawing.Point(0, 313);
            this.mSeparatorDefaultFolders.Margin = new System.Windows.Forms.Padding(0);
            this.mSeparatorDefaultFolders.Name = "mSeparatorDefaultFolders";
            this.mSeparatorDefaultFolders.Padding = new System.Windows.Forms.Padding(7, 0, 0, 0);
            this.mSeparatorDefaultFolders.Size = new System.Drawing.Size(469, 29);
            this.mSeparatorDefaultFolders.TabIndex = 6;
            this.mSeparatorDefaultFolders.Text = "Advanced";
            this.mSeparatorDefaultFolders.TextFlags = System.Windows.Forms.TextFormatFlags.Default;
            // 
            // mSeparatorGeneral
            // 
            this.mSeparatorGeneral.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparatorGeneral.BackColor = System.Drawing.Color.Transparent;
            this.mTableLayoutPanel.SetColumnSpan(this.mSeparatorGeneral, 3);
            this.mSeparatorGeneral.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mSeparatorGeneral.LineColor = System.Drawing.Color.LightGray;
            this.mSeparatorGeneral.LineThinness = 1F;
            this.mSeparatorGeneral.Location = new System.Drawing.Point(0, 48);
            this.mSeparatorGeneral.Margin = new System.Windows.Forms.Padding(0);
            this.mSeparatorGeneral.Name = "mSeparatorGeneral";
            this.mSeparatorGeneral.Padding = new System.Windows.Forms.Padding(7, 0, 0, 0);
            this.mSeparatorGeneral.Size = new System.Drawing.Size(469, 29);
            this.mSeparatorGeneral.TabIndex = 1;
            this.mSeparatorGeneral.Text = "General";
            this.mSeparatorGeneral.TextFlags = System.Windows.Forms.TextFormatFlags.Default;
            // 
            // ApplicationOptionsPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoScrollMinSize = new System.Drawing.Size(330, 180);
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.mTableLayoutPanel);
            this.Name = "ApplicationOptionsPage";
            this.Size = new System.Drawing.Size(476, 448);
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.mFlowLayoutPanel.ResumeLayout(false);
            this.mFlowLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        /// <summary>
        /// This box and mCBCloseStartPageAfterSystemLoad are created hidden, yet UpdatePage and
        /// OnCheckedChanged still read and write their settings.
        /// </summary>
        private System.Windows.Forms.CheckBox mCBShowStartPageAtStartup;
        private System.Windows.Forms.TableLayoutPanel mTableLayoutPanel;
        private System.Windows.Forms.Label mInfoLabel;
        private System.Windows.Forms.PictureBox mPictureBox;
        private Studio.View.Controls.CCSeparator mSeparatorGeneral;
        private System.Windows.Forms.CheckBox mCBRestoreProject;
        private System.Windows.Forms.CheckBox mCBSupportPredefinedConn;
        private System.Windows.Forms.CheckBox mCBDisplaySuccessConfirm;
        private Studio.View.Controls.CCSeparator mSeparatorDefaultFolders;
        private System.Windows.Forms.TextBox mSystemsDefaultPathTextBox;
        private System.Windows.Forms.Label mNameLabel;
        private System.Windows.Forms.Button mSystemsPathBrowseButton;
        private System.Windows.Forms.CheckBox mCBValidateAgainstSclSchema;
        private System.Windows.Forms.CheckBox mCBPromptBeforeClosing;
        private System.Windows.Forms.CheckBox mCBCloseStartPageAfterSystemLoad;
        private System.Windows.Forms.FlowLayoutPanel mFlowLayoutPanel;
        private System.Windows.Forms.CheckBox mCBPromptIfVerificationFail;
        private System.Windows.Forms.CheckBox mCBShowDisclaimer;
        private System.Windows.Forms.CheckBox mCBActivateSafeRepository;
    }
}
