using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using Studio.View.Module.IEC103.Properties;

namespace Studio.View.Module.IEC103.Dialogs.ExtPlatformDownload
{
    public class UserAuthenticationDialog : Form, Library.IView
    {
        #region Private Fields

        private IContainer components;
        private TableLayoutPanel mInformationTable;
        private Label mInfoLabel;
        private Label mTitleLabel;
        private Label mTypeLabel;
        protected FlowLayoutPanel mButtonsPanel;
        protected Button mButtonCancel;
        protected Button mButtonOK;
        private Panel panel1;
        private Label mLoginLabel;
        private TextBox mLoginTextBox;
        private PictureBox pictureBox1;
        private Label mPasswordLabel;
        private TextBox mPasswordBox;
        private Studio.View.Library.RoundedPanel mPasswordPanel;
        private Label mWarningLabel;
        public bool ShowWrongCredentialsMessage
        {
            set { mWarningLabel.Visible = value; }
        }

        
        
        public string Password
        {
            get { return mPasswordBox.Text; }
        }

        public string Login
        {
            get { return mLoginTextBox.Text; }
        }

        #endregion

        #region Constructor

        public UserAuthenticationDialog()
        {
            InitializeComponent();

            Text = global::Melrovex.Globalization.LanguageResources.GetString("Px30ExtendedPlatform");
            mPasswordLabel.Text = global::Melrovex.Globalization.LanguageResources.GetString("Password");
            mLoginLabel.Text = global::Melrovex.Globalization.LanguageResources.GetString("Login");
            mWarningLabel.Text = global::Melrovex.Globalization.LanguageResources.GetString("IncorrectLoginNameOrPassword");
            mButtonCancel.Text = global::Melrovex.Globalization.LanguageResources.GetString("Cancel");
            mButtonOK.Text = global::Melrovex.Globalization.LanguageResources.GetString("OK");

            mButtonOK.Enabled = false;
        }
        #endregion


        #region Public Methods

        public void CleanCredentials()
        {
            mPasswordBox.Text = String.Empty;
            mLoginTextBox.Text = String.Empty;
        }
        #endregion

        #region ILanguageChangable implementation

        public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            Text = global::Melrovex.Globalization.LanguageResources.GetString("Px30ExtendedPlatform");
            mPasswordLabel.Text = global::Melrovex.Globalization.LanguageResources.GetString("Password");
            mLoginLabel.Text = global::Melrovex.Globalization.LanguageResources.GetString("Login");
            mWarningLabel.Text = global::Melrovex.Globalization.LanguageResources.GetString("IncorrectLoginNameOrPassword");
            mButtonCancel.Text = global::Melrovex.Globalization.LanguageResources.GetString("Cancel");
            mButtonOK.Text = global::Melrovex.Globalization.LanguageResources.GetString("OK");
        }
        #endregion
        #region Event Handlers

        private void mLoginTextBox_TextChanged(object sender, System.EventArgs e)
        {
            if (String.IsNullOrEmpty(this.mPasswordBox.Text) ||
                String.IsNullOrEmpty(this.mLoginTextBox.Text))
            {
                mButtonOK.Enabled = false;
            }
            else
            {
                mButtonOK.Enabled = true;
            }
        }

        private void mPasswordBox_TextChanged(object sender, System.EventArgs e)
        {
            if (String.IsNullOrEmpty(this.mPasswordBox.Text) ||
                String.IsNullOrEmpty(this.mLoginTextBox.Text))
            {
                mButtonOK.Enabled = false;
            }
            else
            {
                mButtonOK.Enabled = true;
            }
        }

        private void mButtonOK_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void mButtonCancel_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
        #endregion

        #region Component Designer generated code
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            this.mInformationTable = new System.Windows.Forms.TableLayoutPanel();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.mTitleLabel = new System.Windows.Forms.Label();
            this.mTypeLabel = new System.Windows.Forms.Label();
            this.mButtonsPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mButtonCancel = new System.Windows.Forms.Button();
            this.mButtonOK = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.mWarningLabel = new System.Windows.Forms.Label();
            this.mLoginLabel = new System.Windows.Forms.Label();
            this.mLoginTextBox = new System.Windows.Forms.TextBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.mPasswordLabel = new System.Windows.Forms.Label();
            this.mPasswordBox = new System.Windows.Forms.TextBox();
            this.mPasswordPanel = new Studio.View.Library.RoundedPanel();
            this.mInformationTable.SuspendLayout();
            this.mButtonsPanel.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.mPasswordPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mInformationTable
            // 
            this.mInformationTable.AutoSize = true;
            this.mInformationTable.ColumnCount = 2;
            this.mInformationTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mInformationTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mInformationTable.Controls.Add(this.mInfoLabel, 0, 1);
            this.mInformationTable.Controls.Add(this.mTitleLabel, 0, 0);
            this.mInformationTable.Location = new System.Drawing.Point(0, 0);
            this.mInformationTable.Name = "mInformationTable";
            this.mInformationTable.RowCount = 2;
            this.mInformationTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mInformationTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mInformationTable.Size = new System.Drawing.Size(200, 100);
            this.mInformationTable.TabIndex = 0;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.AutoSize = true;
            this.mInformationTable.SetColumnSpan(this.mInfoLabel, 2);
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(3, 20);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Padding = new System.Windows.Forms.Padding(10, 7, 10, 7);
            this.mInfoLabel.Size = new System.Drawing.Size(194, 80);
            this.mInfoLabel.TabIndex = 1;
            this.mInfoLabel.Text = "Please type the password for the device:";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mTitleLabel
            // 
            this.mTitleLabel.AutoSize = true;
            this.mInformationTable.SetColumnSpan(this.mTitleLabel, 2);
            this.mTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTitleLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitleLabel.Location = new System.Drawing.Point(3, 0);
            this.mTitleLabel.Name = "mTitleLabel";
            this.mTitleLabel.Padding = new System.Windows.Forms.Padding(7, 7, 7, 0);
            this.mTitleLabel.Size = new System.Drawing.Size(194, 20);
            this.mTitleLabel.TabIndex = 0;
            this.mTitleLabel.Text = "Enter Device Password";
            this.mTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mTypeLabel
            // 
            this.mTypeLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mTypeLabel.AutoSize = true;
            this.mTypeLabel.ForeColor = System.Drawing.Color.Gray;
            this.mTypeLabel.Location = new System.Drawing.Point(3, 76);
            this.mTypeLabel.Margin = new System.Windows.Forms.Padding(3);
            this.mTypeLabel.Name = "mTypeLabel";
            this.mTypeLabel.Padding = new System.Windows.Forms.Padding(20, 3, 3, 3);
            this.mTypeLabel.Size = new System.Drawing.Size(120, 19);
            this.mTypeLabel.TabIndex = 0;
            this.mTypeLabel.Text = "Type:";
            this.mTypeLabel.Visible = false;
            // 
            // mButtonsPanel
            // 
            this.mButtonsPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mButtonsPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mButtonsPanel.Controls.Add(this.mButtonCancel);
            this.mButtonsPanel.Controls.Add(this.mButtonOK);
            this.mButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mButtonsPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.mButtonsPanel.Location = new System.Drawing.Point(0, 206);
            this.mButtonsPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mButtonsPanel.Name = "mButtonsPanel";
            this.mButtonsPanel.Size = new System.Drawing.Size(402, 31);
            this.mButtonsPanel.TabIndex = 4;
            // 
            // mButtonCancel
            // 
            this.mButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mButtonCancel.Location = new System.Drawing.Point(324, 3);
            this.mButtonCancel.Name = "mButtonCancel";
            this.mButtonCancel.Size = new System.Drawing.Size(75, 25);
            this.mButtonCancel.TabIndex = 0;
            this.mButtonCancel.Text = "Cancel";
            this.mButtonCancel.UseVisualStyleBackColor = true;
            this.mButtonCancel.Click += new System.EventHandler(this.mButtonCancel_Click);
            // 
            // mButtonOK
            // 
            this.mButtonOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.mButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.mButtonOK.Location = new System.Drawing.Point(246, 3);
            this.mButtonOK.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.mButtonOK.Name = "mButtonOK";
            this.mButtonOK.Size = new System.Drawing.Size(75, 25);
            this.mButtonOK.TabIndex = 3;
            this.mButtonOK.Text = "OK";
            this.mButtonOK.UseVisualStyleBackColor = true;
            this.mButtonOK.Click += new System.EventHandler(this.mButtonOK_Click);
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.panel1.Controls.Add(this.mWarningLabel);
            this.panel1.Controls.Add(this.mPasswordPanel);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(402, 206);
            this.panel1.TabIndex = 11;
            // 
            // mWarningLabel
            // 
            this.mWarningLabel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mWarningLabel.AutoSize = true;
            this.mWarningLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mWarningLabel.ForeColor = System.Drawing.Color.Red;
            this.mWarningLabel.Location = new System.Drawing.Point(123, 154);
            this.mWarningLabel.Margin = new System.Windows.Forms.Padding(3, 10, 3, 15);
            this.mWarningLabel.MaximumSize = new System.Drawing.Size(450, 0);
            this.mWarningLabel.Name = "mWarningLabel";
            this.mWarningLabel.Size = new System.Drawing.Size(58, 14);
            this.mWarningLabel.TabIndex = 22;
            this.mWarningLabel.Text = "Warning";
            this.mWarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.mWarningLabel.Visible = false;
            // 
            // mLoginLabel
            // 
            this.mLoginLabel.AutoSize = true;
            this.mLoginLabel.Location = new System.Drawing.Point(84, 7);
            this.mLoginLabel.Name = "mLoginLabel";
            this.mLoginLabel.Size = new System.Drawing.Size(36, 13);
            this.mLoginLabel.TabIndex = 20;
            this.mLoginLabel.Text = "Login:";
            this.mLoginLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mLoginTextBox
            // 
            this.mLoginTextBox.Location = new System.Drawing.Point(87, 23);
            this.mLoginTextBox.Name = "mLoginTextBox";
            this.mLoginTextBox.Size = new System.Drawing.Size(199, 20);
            this.mLoginTextBox.TabIndex = 1;
            this.mLoginTextBox.UseSystemPasswordChar = true;
            this.mLoginTextBox.TextChanged += new System.EventHandler(this.mLoginTextBox_TextChanged);
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::Studio.View.Module.IEC103.Properties.Resources.Keys;
            this.pictureBox1.InitialImage = null;
            this.pictureBox1.Location = new System.Drawing.Point(24, 23);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Padding = new System.Windows.Forms.Padding(3);
            this.pictureBox1.Size = new System.Drawing.Size(54, 54);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 19;
            this.pictureBox1.TabStop = false;
            // 
            // mPasswordLabel
            // 
            this.mPasswordLabel.AutoSize = true;
            this.mPasswordLabel.Location = new System.Drawing.Point(84, 46);
            this.mPasswordLabel.Name = "mPasswordLabel";
            this.mPasswordLabel.Size = new System.Drawing.Size(56, 13);
            this.mPasswordLabel.TabIndex = 17;
            this.mPasswordLabel.Text = "Password:";
            this.mPasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mPasswordBox
            // 
            this.mPasswordBox.Location = new System.Drawing.Point(87, 62);
            this.mPasswordBox.Name = "mPasswordBox";
            this.mPasswordBox.Size = new System.Drawing.Size(199, 20);
            this.mPasswordBox.TabIndex = 2;
            this.mPasswordBox.UseSystemPasswordChar = true;
            this.mPasswordBox.TextChanged += new System.EventHandler(this.mPasswordBox_TextChanged);
            // 
            // mPasswordPanel
            // 
            this.mPasswordPanel.AutoSize = true;
            this.mPasswordPanel.BackColor = System.Drawing.Color.White;
            this.mPasswordPanel.Controls.Add(this.mLoginTextBox);
            this.mPasswordPanel.Controls.Add(this.pictureBox1);
            this.mPasswordPanel.Controls.Add(this.mPasswordLabel);
            this.mPasswordPanel.Controls.Add(this.mPasswordBox);
            this.mPasswordPanel.Controls.Add(this.mLoginLabel);
            this.mPasswordPanel.Location = new System.Drawing.Point(39, 44);
            this.mPasswordPanel.Name = "mPasswordPanel";
            this.mPasswordPanel.Radius = 3;
            this.mPasswordPanel.Size = new System.Drawing.Size(317, 97);
            this.mPasswordPanel.TabIndex = 16;
            // 
            // UserAuthenticationDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(402, 237);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.mButtonsPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UserAuthenticationDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Px30 Extended Platform";
            this.mInformationTable.ResumeLayout(false);
            this.mInformationTable.PerformLayout();
            this.mButtonsPanel.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.mPasswordPanel.ResumeLayout(false);
            this.mPasswordPanel.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
