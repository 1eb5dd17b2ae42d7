/*
 * Asks for a database password in a masked text box and exposes it, together with the path given
 * at construction, through read-only properties. The password passed in stays the value of
 * Password unless OK is clicked, which copies the box's text and sets the OK result; Cancel sets
 * the Cancel result and leaves Password unchanged.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Studio.View.Library;
using Studio.View.Module.Systems.Properties;
using Studio.View.Controls;
using Melrovex.Globalization;

namespace Studio.View.Module.Systems
{
    public class DatabasePasswordDialog : Form, IView
    {
        private string mPath;
        private string mPassword;
        private System.ComponentModel.IContainer components;
        private CCTextBoxWithPrompt mPasswordTextBox;
        private ErrorProvider mErrorProvider;
        private Button mButtonCancel;
        private Button mButtonOk;
        private Label mLabelInformation;
        private FlowLayoutPanel flowLayoutPanel1;
        private Label mPasswordLabel;
        private Label mTitleLabel;

        public string Path
        {
            get { return this.mPath; }
        }

        public string Password
        {
            get { return this.mPassword; }
        }

        public DatabasePasswordDialog() : this(string.Empty, string.Empty) 
        {           
        }

        public DatabasePasswordDialog(string path, string password)
        {
            this.mPath = path;
            this.mPassword = password;

            InitializeComponent();

            if (!this.DesignMode)
        	{
                this.ChangeLanguage(Melrovex.Globalization.LanguageResources.Manager);
            }
		}

        // This EventHandler is called when user clicks on OK button of the Dialog.
        private void OnOKClick(object sender, EventArgs e)
        {
            // The text is taken as it is, with no empty or length check before the dialog closes
            // with OK.
            mPassword = this.mPasswordTextBox.Text;
            this.DialogResult = DialogResult.OK;
        }

        // This EventHandler is called when the user clicks on Cancel button of the Dialog.
        private void OnCancelClick(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }

        // This EventHandler is called when Form Loads.
        private void OnFormLoad(object sender, EventArgs e)
        {
            // Focusing the box on Load lets the user type the password at once.
            this.mPasswordTextBox.Focus();
        }

        # region IView Members

        /// <summary>
        /// A null manager leaves every text as designed; otherwise only the Cancel button's caption
        /// is localized, and the labels and OK button keep their designer text.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
            {
                return;
            }
            this.mButtonCancel.Text = rm.GetString("Cancel");            
        }
        #endregion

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
            this.components = new System.ComponentModel.Container();
            this.mErrorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.mButtonCancel = new System.Windows.Forms.Button();
            this.mButtonOk = new System.Windows.Forms.Button();
            this.mLabelInformation = new System.Windows.Forms.Label();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.mPasswordLabel = new System.Windows.Forms.Label();
            this.mTitleLabel = new System.Windows.Forms.Label();
            this.mPasswordTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).BeginInit();
            this.flowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mErrorProvider
            // 
            this.mErrorProvider.ContainerControl = this;
            // 
            // mButtonCancel
            // 
            this.mButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Ignore;
            this.mButtonCancel.Location = new System.Drawing.Point(238, 5);
            this.mButtonCancel.Margin = new System.Windows.Forms.Padding(3, 5, 6, 5);
            this.mButtonCancel.Name = "mButtonCancel";
            this.mButtonCancel.Size = new System.Drawing.Size(70, 24);
            this.mButtonCancel.TabIndex = 1;
            this.mButtonCancel.Text = "Cancel";
            this.mButtonCancel.UseVisualStyleBackColor = true;
            this.mButtonCancel.Click += new System.EventHandler(this.OnCancelClick);
            // 
            // mButtonOk
            // 
            this.mButtonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mButtonOk.DialogResult = System.Windows.Forms.DialogResult.Retry;
            this.mButtonOk.Location = new System.Drawing.Point(162, 5);
            this.mButtonOk.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mButtonOk.Name = "mButtonOk";
            this.mButtonOk.Size = new System.Drawing.Size(70, 24);
            this.mButtonOk.TabIndex = 0;
            this.mButtonOk.Text = "Ok";
            this.mButtonOk.UseVisualStyleBackColor = true;
            this.mButtonOk.Click += new System.EventHandler(this.OnOKClick);
            // 
            // mLabelInformation
            // 
            this.mLabelInformation.BackColor = System.Drawing.Color.Transparent;
            this.mLabelInformation.ForeColor = System.Drawing.Color.White;
            this.mLabelInformation.Location = new System.Drawing.Point(77, 30);
            this.mLabelInformation.Name = "mLabelInformation";
            this.mLabelInformation.Size = new System.Drawing.Size(233, 27);
            this.mLabelInformation.TabIndex = 1;
            this.mLabelInformation.Text = "Please enter the database password.";
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.Control;
            this.flowLayoutPanel1.Controls.Add(this.mButtonCancel);
            this.flowLayoutPanel1.Controls.Add(this.mButtonOk);
            this.flowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 132);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(314, 34);
            this.flowLayoutPanel1.TabIndex = 7;
            // 
            // mPasswordLabel
            // 
            this.mPasswordLabel.AutoSize = true;
            this.mPasswordLabel.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mPasswordLabel.Location = new System.Drawing.Point(76, 75);
            this.mPasswordLabel.Name = "mPasswordLabel";
            this.mPasswordLabel.Size = new System.Drawing.Size(43, 12);
            this.mPasswordLabel.TabIndex = 3;
            this.mPasswordLabel.Text = "&Password";
            // 
            // mTitleLabel
            // 
            this.mTitleLabel.AutoSize = true;
            this.mTitleLabel.BackColor = System.Drawing.Color.Transparent;
            this.mTitleLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTitleLabel.ForeColor = System.Drawing.Color.DarkBlue;
            this.mTitleLabel.Location = new System.Drawing.Point(75, 11);
            this.mTitleLabel.Name = "mTitleLabel";
            this.mTitleLabel.Size = new System.Drawing.Size(157, 21);
            this.mTitleLabel.TabIndex = 0;
            this.mTitleLabel.Text = "Database Password";
            this.mTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mPasswordTextBox
            // 
            this.mPasswordTextBox.Location = new System.Drawing.Point(78, 89);
            this.mPasswordTextBox.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.mPasswordTextBox.Name = "mPasswordTextBox";
            this.mPasswordTextBox.PromptText = "Password";
            this.mPasswordTextBox.PromptTextColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            this.mPasswordTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mPasswordTextBox.Size = new System.Drawing.Size(159, 22);
            this.mPasswordTextBox.TabIndex = 4;
            this.mPasswordTextBox.UseSystemPasswordChar = true;
            // 
            // DatabasePasswordDialog
            // 
            this.AcceptButton = this.mButtonOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.BackgroundImage = global::Studio.View.Module.Systems.Properties.Resources.Bitmap_1;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.CancelButton = this.mButtonCancel;
            this.ClientSize = new System.Drawing.Size(314, 166);
            this.ControlBox = false;
            this.Controls.Add(this.mTitleLabel);
            this.Controls.Add(this.mPasswordLabel);
            this.Controls.Add(this.mLabelInformation);
            this.Controls.Add(this.mPasswordTextBox);
            this.Controls.Add(this.flowLayoutPanel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.Name = "DatabasePasswordDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = " Authorization";
            this.Load += new System.EventHandler(this.OnFormLoad);
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).EndInit();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
