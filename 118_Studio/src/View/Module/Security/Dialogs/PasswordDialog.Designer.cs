namespace Studio.View.Module.Security.Dialogs
{
    partial class PasswordDialog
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PasswordDialog));
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.mOKButton = new System.Windows.Forms.Button();
            this.mCancelButton = new System.Windows.Forms.Button();
            this.mLinePanel1 = new System.Windows.Forms.Panel();
            this.mTitleLabel = new System.Windows.Forms.Label();
            this.mButtonsFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mLinePanel2 = new System.Windows.Forms.Panel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.roundedPanel1 = new Studio.View.Library.RoundedPanel();
            this.mPasswordPanel = new Studio.View.Library.RoundedPanel();
            this.mPasswordLabel = new System.Windows.Forms.Label();
            this.mPasswordBox = new System.Windows.Forms.TextBox();
            this.mButtonsFlowLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.mPasswordPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(15, 28);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(382, 26);
            this.mInfoLabel.TabIndex = 1;
            this.mInfoLabel.Text = "Please type the password.";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mOKButton
            // 
            this.mOKButton.AutoSize = true;
            this.mOKButton.Enabled = false;
            this.mOKButton.Location = new System.Drawing.Point(245, 6);
            this.mOKButton.Name = "mOKButton";
            this.mOKButton.Size = new System.Drawing.Size(75, 25);
            this.mOKButton.TabIndex = 0;
            this.mOKButton.Text = "OK";
            this.mOKButton.UseVisualStyleBackColor = true;
            this.mOKButton.Click += new System.EventHandler(this.OnOKClick);
            // 
            // mCancelButton
            // 
            this.mCancelButton.AutoSize = true;
            this.mCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mCancelButton.Location = new System.Drawing.Point(326, 6);
            this.mCancelButton.Name = "mCancelButton";
            this.mCancelButton.Size = new System.Drawing.Size(75, 25);
            this.mCancelButton.TabIndex = 1;
            this.mCancelButton.Text = "Cancel";
            this.mCancelButton.UseVisualStyleBackColor = true;
            this.mCancelButton.Click += new System.EventHandler(this.OnCancelClick);
            // 
            // mLinePanel1
            // 
            this.mLinePanel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mLinePanel1.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mLinePanel1.Location = new System.Drawing.Point(10, 60);
            this.mLinePanel1.Margin = new System.Windows.Forms.Padding(0);
            this.mLinePanel1.Name = "mLinePanel1";
            this.mLinePanel1.Size = new System.Drawing.Size(390, 1);
            this.mLinePanel1.TabIndex = 2;
            // 
            // mTitleLabel
            // 
            this.mTitleLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitleLabel.Location = new System.Drawing.Point(12, 12);
            this.mTitleLabel.Name = "mTitleLabel";
            this.mTitleLabel.Size = new System.Drawing.Size(389, 19);
            this.mTitleLabel.TabIndex = 0;
            this.mTitleLabel.Text = "Enter Tortenor Studio Password";
            // 
            // mButtonsFlowLayoutPanel
            // 
            this.mButtonsFlowLayoutPanel.AutoSize = true;
            this.mButtonsFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mButtonsFlowLayoutPanel.Controls.Add(this.mCancelButton);
            this.mButtonsFlowLayoutPanel.Controls.Add(this.mOKButton);
            this.mButtonsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mButtonsFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.mButtonsFlowLayoutPanel.Location = new System.Drawing.Point(0, 178);
            this.mButtonsFlowLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mButtonsFlowLayoutPanel.Name = "mButtonsFlowLayoutPanel";
            this.mButtonsFlowLayoutPanel.Padding = new System.Windows.Forms.Padding(3);
            this.mButtonsFlowLayoutPanel.Size = new System.Drawing.Size(410, 37);
            this.mButtonsFlowLayoutPanel.TabIndex = 1;
            // 
            // mLinePanel2
            // 
            this.mLinePanel2.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mLinePanel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mLinePanel2.Location = new System.Drawing.Point(0, 177);
            this.mLinePanel2.Margin = new System.Windows.Forms.Padding(0);
            this.mLinePanel2.Name = "mLinePanel2";
            this.mLinePanel2.Size = new System.Drawing.Size(410, 1);
            this.mLinePanel2.TabIndex = 3;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::Studio.View.Module.Security.Properties.Resources.GetPermission;
            this.pictureBox1.Location = new System.Drawing.Point(59, 93);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Padding = new System.Windows.Forms.Padding(3);
            this.pictureBox1.Size = new System.Drawing.Size(54, 54);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 4;
            this.pictureBox1.TabStop = false;
            // 
            // roundedPanel1
            // 
            this.roundedPanel1.BackColor = System.Drawing.Color.White;
            this.roundedPanel1.Location = new System.Drawing.Point(53, 86);
            this.roundedPanel1.Name = "roundedPanel1";
            this.roundedPanel1.Radius = 3;
            this.roundedPanel1.Size = new System.Drawing.Size(66, 66);
            this.roundedPanel1.TabIndex = 5;
            // 
            // mPasswordPanel
            // 
            this.mPasswordPanel.BackColor = System.Drawing.Color.White;
            this.mPasswordPanel.Controls.Add(this.mPasswordLabel);
            this.mPasswordPanel.Controls.Add(this.mPasswordBox);
            this.mPasswordPanel.Location = new System.Drawing.Point(40, 79);
            this.mPasswordPanel.Name = "mPasswordPanel";
            this.mPasswordPanel.Radius = 3;
            this.mPasswordPanel.Size = new System.Drawing.Size(331, 80);
            this.mPasswordPanel.TabIndex = 0;
            // 
            // mPasswordLabel
            // 
            this.mPasswordLabel.AutoSize = true;
            this.mPasswordLabel.BackColor = System.Drawing.Color.Transparent;
            this.mPasswordLabel.Location = new System.Drawing.Point(86, 21);
            this.mPasswordLabel.Name = "mPasswordLabel";
            this.mPasswordLabel.Size = new System.Drawing.Size(57, 13);
            this.mPasswordLabel.TabIndex = 0;
            this.mPasswordLabel.Text = "Password:";
            // 
            // mPasswordBox
            // 
            this.mPasswordBox.Location = new System.Drawing.Point(89, 37);
            this.mPasswordBox.Name = "mPasswordBox";
            this.mPasswordBox.Size = new System.Drawing.Size(223, 21);
            this.mPasswordBox.TabIndex = 1;
            this.mPasswordBox.UseSystemPasswordChar = true;
            this.mPasswordBox.TextChanged += new System.EventHandler(this.OnPasswordBoxTextChanged);
            // 
            // PasswordDialog
            // 
            this.AcceptButton = this.mOKButton;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mCancelButton;
            this.ClientSize = new System.Drawing.Size(410, 215);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.roundedPanel1);
            this.Controls.Add(this.mLinePanel2);
            this.Controls.Add(this.mButtonsFlowLayoutPanel);
            this.Controls.Add(this.mPasswordPanel);
            this.Controls.Add(this.mTitleLabel);
            this.Controls.Add(this.mLinePanel1);
            this.Controls.Add(this.mInfoLabel);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = global::Studio.View.Module.Security.Properties.Resources.studioIcon;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PasswordDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Tortenor Studio Security";
            this.Shown += new System.EventHandler(this.OnPasswordDialogShown);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.OnFormClosed);
            this.mButtonsFlowLayoutPanel.ResumeLayout(false);
            this.mButtonsFlowLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.mPasswordPanel.ResumeLayout(false);
            this.mPasswordPanel.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label mInfoLabel;
        private System.Windows.Forms.TextBox mPasswordBox;
        private System.Windows.Forms.Button mOKButton;
        private System.Windows.Forms.Button mCancelButton;
        private System.Windows.Forms.Label mPasswordLabel;        
        private System.Windows.Forms.Panel mLinePanel1;
        private System.Windows.Forms.Label mTitleLabel;        
        private Studio.View.Library.RoundedPanel mPasswordPanel;
        private System.Windows.Forms.FlowLayoutPanel mButtonsFlowLayoutPanel;
        private System.Windows.Forms.Panel mLinePanel2;
        private System.Windows.Forms.PictureBox pictureBox1;
        private Studio.View.Library.RoundedPanel roundedPanel1;
    }
}
