using System;
using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.AE2RConfig.View
{
    /// <summary>
    /// Asks for a new device password, typed twice; Apply is enabled once both entries match.
    /// </summary>
    public class SetPasswordDialog : Form
    {
        private Label mPasswordLabel;
        private Label mConfirmLabel;
        private TextBox mPasswordTextBox;
        private TextBox mConfirmTextBox;
        private Button mApplyButton;
        private Button mCancelButton;

        public SetPasswordDialog()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// True when the dialog was closed with Apply.
        /// </summary>
        public bool ApplyCilcked { get; private set; }

        public string Password
        {
            get
            {
                return this.mPasswordTextBox.Text;
            }
        }

        private void OnPasswordChanged(object sender, EventArgs e)
        {
            this.mApplyButton.Enabled = 0 < this.mPasswordTextBox.Text.Length &&
                                        this.mPasswordTextBox.Text == this.mConfirmTextBox.Text;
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
            this.mPasswordLabel = new Label();
            this.mConfirmLabel = new Label();
            this.mPasswordTextBox = new TextBox();
            this.mConfirmTextBox = new TextBox();
            this.mApplyButton = new Button();
            this.mCancelButton = new Button();
            this.SuspendLayout();
            // 
            // mPasswordLabel
            // 
            this.mPasswordLabel.AutoSize = true;
            this.mPasswordLabel.Location = new Point(12, 15);
            this.mPasswordLabel.Name = "mPasswordLabel";
            this.mPasswordLabel.Text = "Password:";
            // 
            // mPasswordTextBox
            // 
            this.mPasswordTextBox.Location = new Point(110, 12);
            this.mPasswordTextBox.Name = "mPasswordTextBox";
            this.mPasswordTextBox.Size = new Size(160, 21);
            this.mPasswordTextBox.TabIndex = 0;
            this.mPasswordTextBox.UseSystemPasswordChar = true;
            this.mPasswordTextBox.TextChanged += new EventHandler(this.OnPasswordChanged);
            // 
            // mConfirmLabel
            // 
            this.mConfirmLabel.AutoSize = true;
            this.mConfirmLabel.Location = new Point(12, 42);
            this.mConfirmLabel.Name = "mConfirmLabel";
            this.mConfirmLabel.Text = "Confirm password:";
            // 
            // mConfirmTextBox
            // 
            this.mConfirmTextBox.Location = new Point(110, 39);
            this.mConfirmTextBox.Name = "mConfirmTextBox";
            this.mConfirmTextBox.Size = new Size(160, 21);
            this.mConfirmTextBox.TabIndex = 1;
            this.mConfirmTextBox.UseSystemPasswordChar = true;
            this.mConfirmTextBox.TextChanged += new EventHandler(this.OnPasswordChanged);
            // 
            // mApplyButton
            // 
            this.mApplyButton.Enabled = false;
            this.mApplyButton.Location = new Point(114, 72);
            this.mApplyButton.Name = "mApplyButton";
            this.mApplyButton.TabIndex = 2;
            this.mApplyButton.Text = "&Apply";
            this.mApplyButton.Click += new EventHandler(this.OnApplyClick);
            // 
            // mCancelButton
            // 
            this.mCancelButton.DialogResult = DialogResult.Cancel;
            this.mCancelButton.Location = new Point(195, 72);
            this.mCancelButton.Name = "mCancelButton";
            this.mCancelButton.TabIndex = 3;
            this.mCancelButton.Text = "&Cancel";
            this.mCancelButton.Click += new EventHandler(this.OnCancelClick);
            // 
            // SetPasswordDialog
            // 
            this.AcceptButton = this.mApplyButton;
            this.CancelButton = this.mCancelButton;
            this.ClientSize = new Size(284, 107);
            this.Controls.Add(this.mPasswordLabel);
            this.Controls.Add(this.mPasswordTextBox);
            this.Controls.Add(this.mConfirmLabel);
            this.Controls.Add(this.mConfirmTextBox);
            this.Controls.Add(this.mApplyButton);
            this.Controls.Add(this.mCancelButton);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SetPasswordDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Set Password";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
