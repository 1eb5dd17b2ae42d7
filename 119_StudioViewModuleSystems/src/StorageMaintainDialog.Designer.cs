namespace Studio.View.Module.Systems
{
    partial class StorageMaintainDialog
    {
        private System.ComponentModel.IContainer components = null;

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
            this.mErrorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.mPathTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mButtonCancel = new System.Windows.Forms.Button();
            this.mButtonOk = new System.Windows.Forms.Button();
            this.mLabelInformation = new System.Windows.Forms.Label();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.mLoadStorageCheckBox = new System.Windows.Forms.CheckBox();
            this.mPasswordTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mLabelLine = new System.Windows.Forms.Label();
            this.mNameLabel = new System.Windows.Forms.Label();
            this.mDescriptionLabel = new System.Windows.Forms.Label();
            this.mTitleLabel = new System.Windows.Forms.Label();
            this.mPathLabel = new System.Windows.Forms.Label();
            this.mDescriptionTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mNameTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mBrowse = new System.Windows.Forms.Button();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).BeginInit();
            this.flowLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.SuspendLayout();
            // 
            // mErrorProvider
            // 
            this.mErrorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink;
            this.mErrorProvider.ContainerControl = this;
            // 
            // mPathTextBox
            // 
            this.mPathTextBox.Enabled = false;
            this.mErrorProvider.SetIconPadding(this.mPathTextBox, 40);
            this.mPathTextBox.Location = new System.Drawing.Point(53, 188);
            this.mPathTextBox.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mPathTextBox.MaxLength = 255;
            this.mPathTextBox.Name = "mPathTextBox";
            this.mPathTextBox.PromptText = "Path to System file";
            this.mPathTextBox.PromptTextColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mPathTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mPathTextBox.Size = new System.Drawing.Size(374, 21);
            this.mPathTextBox.TabIndex = 8;
            this.mPathTextBox.TextChanged += new System.EventHandler(this.OnPathTextChanged);
            // 
            // mButtonCancel
            // 
            this.mButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Ignore;
            this.mButtonCancel.Location = new System.Drawing.Point(433, 4);
            this.mButtonCancel.Name = "mButtonCancel";
            this.mButtonCancel.Size = new System.Drawing.Size(75, 23);
            this.mButtonCancel.TabIndex = 1;
            this.mButtonCancel.Text = "Cancel";
            this.mButtonCancel.UseVisualStyleBackColor = true;
            this.mButtonCancel.Click += new System.EventHandler(this.OnCancel);
            // 
            // mButtonOk
            // 
            this.mButtonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mButtonOk.DialogResult = System.Windows.Forms.DialogResult.Retry;
            this.mButtonOk.Location = new System.Drawing.Point(352, 4);
            this.mButtonOk.Name = "mButtonOk";
            this.mButtonOk.Size = new System.Drawing.Size(75, 23);
            this.mButtonOk.TabIndex = 0;
            this.mButtonOk.Text = "Ok";
            this.mButtonOk.UseVisualStyleBackColor = true;
            this.mButtonOk.Click += new System.EventHandler(this.OnOK);
            // 
            // mLabelInformation
            // 
            this.mLabelInformation.BackColor = System.Drawing.Color.Transparent;
            this.mLabelInformation.ForeColor = System.Drawing.Color.Gray;
            this.mLabelInformation.Location = new System.Drawing.Point(50, 31);
            this.mLabelInformation.Name = "mLabelInformation";
            this.mLabelInformation.Size = new System.Drawing.Size(455, 25);
            this.mLabelInformation.TabIndex = 1;
            this.mLabelInformation.Text = "Please enter name, description, path and password for System";
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.Control;
            this.flowLayoutPanel1.Controls.Add(this.mButtonCancel);
            this.flowLayoutPanel1.Controls.Add(this.mButtonOk);
            this.flowLayoutPanel1.Controls.Add(this.mLoadStorageCheckBox);
            this.flowLayoutPanel1.Controls.Add(this.mPasswordTextBox);
            this.flowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 236);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(511, 31);
            this.flowLayoutPanel1.TabIndex = 12;
            // 
            // mLoadStorageCheckBox
            // 
            this.mLoadStorageCheckBox.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mLoadStorageCheckBox.AutoSize = true;
            this.mLoadStorageCheckBox.Checked = true;
            this.mLoadStorageCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mLoadStorageCheckBox.Location = new System.Drawing.Point(180, 7);
            this.mLoadStorageCheckBox.Name = "mLoadStorageCheckBox";
            this.mLoadStorageCheckBox.Size = new System.Drawing.Size(166, 17);
            this.mLoadStorageCheckBox.TabIndex = 13;
            this.mLoadStorageCheckBox.Text = "Load system after operation.";
            this.mLoadStorageCheckBox.UseVisualStyleBackColor = true;
            this.mLoadStorageCheckBox.Visible = false;
            // 
            // mPasswordTextBox
            // 
            this.mPasswordTextBox.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mPasswordTextBox.Location = new System.Drawing.Point(12, 5);
            this.mPasswordTextBox.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mPasswordTextBox.Name = "mPasswordTextBox";
            this.mPasswordTextBox.PasswordChar = '*';
            this.mPasswordTextBox.PromptText = "Password";
            this.mPasswordTextBox.PromptTextColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mPasswordTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mPasswordTextBox.Size = new System.Drawing.Size(162, 21);
            this.mPasswordTextBox.TabIndex = 11;
            this.mPasswordTextBox.UseSystemPasswordChar = true;
            this.mPasswordTextBox.Visible = false;
            // 
            // mLabelLine
            // 
            this.mLabelLine.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.mLabelLine.BackColor = System.Drawing.SystemColors.Control;
            this.mLabelLine.Location = new System.Drawing.Point(-3, 69);
            this.mLabelLine.Margin = new System.Windows.Forms.Padding(0);
            this.mLabelLine.Name = "mLabelLine";
            this.mLabelLine.Size = new System.Drawing.Size(514, 1);
            this.mLabelLine.TabIndex = 2;
            // 
            // mNameLabel
            // 
            this.mNameLabel.AutoSize = true;
            this.mNameLabel.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mNameLabel.Location = new System.Drawing.Point(51, 80);
            this.mNameLabel.Name = "mNameLabel";
            this.mNameLabel.Size = new System.Drawing.Size(30, 11);
            this.mNameLabel.TabIndex = 3;
            this.mNameLabel.Text = "&Name";
            // 
            // mDescriptionLabel
            // 
            this.mDescriptionLabel.AutoSize = true;
            this.mDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDescriptionLabel.Location = new System.Drawing.Point(51, 126);
            this.mDescriptionLabel.Name = "mDescriptionLabel";
            this.mDescriptionLabel.Size = new System.Drawing.Size(50, 11);
            this.mDescriptionLabel.TabIndex = 5;
            this.mDescriptionLabel.Text = "&Description";
            // 
            // mTitleLabel
            // 
            this.mTitleLabel.AutoSize = true;
            this.mTitleLabel.BackColor = System.Drawing.Color.Transparent;
            this.mTitleLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitleLabel.Location = new System.Drawing.Point(50, 13);
            this.mTitleLabel.Name = "mTitleLabel";
            this.mTitleLabel.Size = new System.Drawing.Size(109, 14);
            this.mTitleLabel.TabIndex = 0;
            this.mTitleLabel.Text = "Maintain System";
            this.mTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mPathLabel
            // 
            this.mPathLabel.AutoSize = true;
            this.mPathLabel.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mPathLabel.Location = new System.Drawing.Point(51, 172);
            this.mPathLabel.Name = "mPathLabel";
            this.mPathLabel.Size = new System.Drawing.Size(85, 11);
            this.mPathLabel.TabIndex = 7;
            this.mPathLabel.Text = "Path to &System file";
            // 
            // mDescriptionTextBox
            // 
            this.mDescriptionTextBox.Location = new System.Drawing.Point(53, 142);
            this.mDescriptionTextBox.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mDescriptionTextBox.Name = "mDescriptionTextBox";
            this.mDescriptionTextBox.PromptText = "Description";
            this.mDescriptionTextBox.PromptTextColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mDescriptionTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDescriptionTextBox.Size = new System.Drawing.Size(374, 21);
            this.mDescriptionTextBox.TabIndex = 6;
            // 
            // mNameTextBox
            // 
            this.mNameTextBox.Location = new System.Drawing.Point(53, 96);
            this.mNameTextBox.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mNameTextBox.MaxLength = 25;
            this.mNameTextBox.Name = "mNameTextBox";
            this.mNameTextBox.PromptText = "Name";
            this.mNameTextBox.PromptTextColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mNameTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mNameTextBox.Size = new System.Drawing.Size(374, 21);
            this.mNameTextBox.TabIndex = 4;
            this.mNameTextBox.TextChanged += new System.EventHandler(this.OnNameTextChanged);
            this.mNameTextBox.Leave += new System.EventHandler(this.NameTextChangedFinished);
            // 
            // mBrowse
            // 
            this.mBrowse.Image = global::Studio.View.Module.Systems.Properties.Resources.FolderOpen;
            this.mBrowse.Location = new System.Drawing.Point(433, 185);
            this.mBrowse.Name = "mBrowse";
            this.mBrowse.Size = new System.Drawing.Size(32, 27);
            this.mBrowse.TabIndex = 9;
            this.mBrowse.UseVisualStyleBackColor = true;
            this.mBrowse.Click += new System.EventHandler(this.OnBrowse);
            // 
            // mPictureBox
            // 
            this.mPictureBox.Image = global::Studio.View.Module.Systems.Properties.Resources.System32;
            this.mPictureBox.Location = new System.Drawing.Point(10, 12);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(32, 32);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 6;
            this.mPictureBox.TabStop = false;
            // 
            // StorageMaintainDialog
            // 
            this.AcceptButton = this.mButtonOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mButtonCancel;
            this.ClientSize = new System.Drawing.Size(511, 267);
            this.Controls.Add(this.mBrowse);
            this.Controls.Add(this.mPathLabel);
            this.Controls.Add(this.mPathTextBox);
            this.Controls.Add(this.mTitleLabel);
            this.Controls.Add(this.mDescriptionLabel);
            this.Controls.Add(this.mNameLabel);
            this.Controls.Add(this.mLabelLine);
            this.Controls.Add(this.mPictureBox);
            this.Controls.Add(this.mDescriptionTextBox);
            this.Controls.Add(this.mLabelInformation);
            this.Controls.Add(this.mNameTextBox);
            this.Controls.Add(this.flowLayoutPanel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StorageMaintainDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = " Maintain Storage";
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).EndInit();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Studio.View.Controls.CCTextBoxWithPrompt mNameTextBox;
        private System.Windows.Forms.ErrorProvider mErrorProvider;
        private System.Windows.Forms.Button mButtonCancel;
        private System.Windows.Forms.Button mButtonOk;
        private System.Windows.Forms.Label mLabelInformation;
        private Studio.View.Controls.CCTextBoxWithPrompt mDescriptionTextBox;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.Label mDescriptionLabel;
        private System.Windows.Forms.Label mNameLabel;
        private System.Windows.Forms.Label mLabelLine;
        private System.Windows.Forms.PictureBox mPictureBox;
        private System.Windows.Forms.Label mTitleLabel;
        private System.Windows.Forms.Label mPathLabel;
        private Studio.View.Controls.CCTextBoxWithPrompt mPathTextBox;
        private System.Windows.Forms.Button mBrowse;
        private System.Windows.Forms.CheckBox mLoadStorageCheckBox;
        private Studio.View.Controls.CCTextBoxWithPrompt mPasswordTextBox;
    }
}
