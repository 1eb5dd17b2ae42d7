using System;
using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.AE2RConfig.View
{
    /// <summary>
    /// Changes the stored device password (a new one, typed twice) or clears it.
    /// </summary>
    public class UpdatePasswordDialog : Form
    {
        private RadioButton mChangeRadioButton;
        private RadioButton mClearRadioButton;
        private Label mPasswordLabel;
        private Label mConfirmLabel;
        private TextBox mPasswordTextBox;
        private TextBox mConfirmTextBox;
        private Button mApplyButton;
        private Button mCancelButton;

        public UpdatePasswordDialog()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// True when the dialog was closed with Apply.
        /// </summary>
        public bool ApplyCilcked { get; private set; }

        /// <summary>
        /// True for a new password, false when the password is to be cleared.
        /// </summary>
        public bool PasswordSet
        {
            get
            {
                return this.mChangeRadioButton.Checked;
            }
        }

        public string Password
        {
            get
            {
                return this.PasswordSet ? this.mPasswordTextBox.Text : string.Empty;
            }
        }

        private void OnInputChanged(object sender, EventArgs e)
        {
            this.mPasswordTextBox.Enabled = this.PasswordSet;
            this.mConfirmTextBox.Enabled = this.PasswordSet;
            this.mApplyButton.Enabled = !this.PasswordSet ||
                                        (0 < this.mPasswordTextBox.Text.Length &&
                                         this.mPasswordTextBox.Text == this.mConfirmTextBox.Text);
        }

        private void OnApplyClick(object sender, EventArgs e)
        {
            this.ApplyCilcked = true;
            this.Close();
        }

        private void OnCancelClick(object sender, EventArgs e)
        {
            this.Close();
        }

        private void InitializeComponent()
        {
            this.mChangeRadioButton = new RadioButton();
            this.mClearRadioButton = new RadioButton();
            this.mPasswordLabel = new Label();
            this.mConfirmLabel = new Label();
            this.mPasswordTextBox = new TextBox();
            this.mConfirmTextBox = new TextBox();
            this.mApplyButton = new Button();
            this.mCancelButton = new Button();
            this.SuspendLayout();
            // 
            // mChangeRadioButton
            // 
            this.mChangeRadioButton.AutoSize = true;
            this.mChangeRadioButton.Checked = true;
            this.mChangeRadioButton.Location = new Point(12, 12);
            this.mChangeRadioButton.Name = "mChangeRadioButton";
            this.mChangeRadioButton.TabIndex = 0;
            this.mChangeRadioButton.TabStop = true;
            this.mChangeRadioButton.Text = "C&hange password";
            this.mChangeRadioButton.CheckedChanged += new EventHandler(this.OnInputChanged);
            // 
            // mPasswordLabel
            // 
            this.mPasswordLabel.AutoSize = true;
            this.mPasswordLabel.Location = new Point(28, 40);
            this.mPasswordLabel.Name = "mPasswordLabel";
            this.mPasswordLabel.Text = "New password:";
            // 
            // mPasswordTextBox
            // 
            this.mPasswordTextBox.Location = new Point(126, 37);
            this.mPasswordTextBox.Name = "mPasswordTextBox";
            this.mPasswordTextBox.Size = new Size(144, 21);
            this.mPasswordTextBox.TabIndex = 1;
            this.mPasswordTextBox.UseSystemPasswordChar = true;
            this.mPasswordTextBox.TextChanged += new EventHandler(this.OnInputChanged);
            // 
            // mConfirmLabel
            // 
            this.mConfirmLabel.AutoSize = true;
            this.mConfirmLabel.Location = new Point(28, 67);
            this.mConfirmLabel.Name = "mConfirmLabel";
            this.mConfirmLabel.Text = "Confirm password:";
            // 
            // mConfirmTextBox
            // 
            this.mConfirmTextBox.Location = new Point(126, 64);
            this.mConfirmTextBox.Name = "mConfirmTextBox";
            this.mConfirmTextBox.Size = new Size(144, 21);
            this.mConfirmTextBox.TabIndex = 2;
            this.mConfirmTextBox.UseSystemPasswordChar = true;
            this.mConfirmTextBox.TextChanged += new EventHandler(this.OnInputChanged);
            // 
            // mClearRadioButton
            // 
            this.mClearRadioButton.AutoSize = true;
            this.mClearRadioButton.Location = new Point(12, 94);
            this.mClearRadioButton.Name = "mClearRadioButton";
            this.mClearRadioButton.TabIndex = 3;
            this.mClearRadioButton.Text = "C&lear password";
            this.mClearRadioButton.CheckedChanged += new EventHandler(this.OnInputChanged);
            // 
            // mApplyButton
            // 
            this.mApplyButton.Enabled = false;
            this.mApplyButton.Location = new Point(114, 124);
            this.mApplyButton.Name = "mApplyButton";
            this.mApplyButton.TabIndex = 4;
            this.mApplyButton.Text = "&Apply";
            this.mApplyButton.Click += new EventHandler(this.OnApplyClick);
            // 
            // mCancelButton
            // 
            this.mCancelButton.DialogResult = DialogResult.Cancel;
            this.mCancelButton.Location = new Point(195, 124);
            this.mCancelButton.Name = "mCancelButton";
            this.mCancelButton.TabIndex = 5;
            this.mCancelButton.Text = "&Cancel";
            this.mCancelButton.Click += new EventHandler(this.OnCancelClick);
            // 
            // UpdatePasswordDialog
            // 
            this.AcceptButton = this.mApplyButton;
            this.CancelButton = this.mCancelButton;
            this.ClientSize = new Size(284, 159);
            this.Controls.Add(this.mChangeRadioButton);
            this.Controls.Add(this.mPasswordLabel);
            this.Controls.Add(this.mPasswordTextBox);
            this.Controls.Add(this.mConfirmLabel);
            this.Controls.Add(this.mConfirmTextBox);
            this.Controls.Add(this.mClearRadioButton);
            this.Controls.Add(this.mApplyButton);
            this.Controls.Add(this.mCancelButton);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "UpdatePasswordDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Update Password";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
