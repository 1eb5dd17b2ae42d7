using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace TORVATRA.Dialog.Authorization
{
    /// <summary>
    /// Asks for the user name and password of a server that refused access.
    /// </summary>
    public class AuthorizationDialog : Form
    {
        private Label mServerLabel;
        private Label mUserNameLabel;
        private TextBox mUserNameTextBox;
        private Label mPasswordLabel;
        private TextBox mPasswordTextBox;
        private Button mOkButton;
        private Button mCancelButton;

        public AuthorizationDialog()
            : this(false)
        {
        }

        /// <summary>
        /// A retry says so in the dialog's title.
        /// </summary>
        public AuthorizationDialog(bool retry)
        {
            mServerLabel = new Label();
            mUserNameLabel = new Label();
            mUserNameTextBox = new TextBox();
            mPasswordLabel = new Label();
            mPasswordTextBox = new TextBox();
            mOkButton = new Button();
            mCancelButton = new Button();

            mServerLabel.Location = new Point(12, 10);
            mServerLabel.Size = new Size(260, 30);

            mUserNameLabel.AutoSize = true;
            mUserNameLabel.Location = new Point(12, 48);
            mUserNameLabel.Text = LanguageResources.GetString("UserName");
            mUserNameTextBox.Location = new Point(100, 45);
            mUserNameTextBox.Size = new Size(172, 20);

            mPasswordLabel.AutoSize = true;
            mPasswordLabel.Location = new Point(12, 76);
            mPasswordLabel.Text = LanguageResources.GetString("Password");
            mPasswordTextBox.Location = new Point(100, 73);
            mPasswordTextBox.Size = new Size(172, 20);
            mPasswordTextBox.UseSystemPasswordChar = true;

            mOkButton.DialogResult = DialogResult.OK;
            mOkButton.Location = new Point(116, 105);
            mOkButton.Text = LanguageResources.GetString("OK");

            mCancelButton.DialogResult = DialogResult.Cancel;
            mCancelButton.Location = new Point(197, 105);
            mCancelButton.Text = LanguageResources.GetString("Cancel");

            AcceptButton = mOkButton;
            CancelButton = mCancelButton;
            ClientSize = new Size(284, 140);
            Controls.Add(mServerLabel);
            Controls.Add(mUserNameLabel);
            Controls.Add(mUserNameTextBox);
            Controls.Add(mPasswordLabel);
            Controls.Add(mPasswordTextBox);
            Controls.Add(mOkButton);
            Controls.Add(mCancelButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString(retry ? "CannotLogIntoTheServer" : "ServerRequested");
        }

        private string mServerName;
        private string mServerDescription;

        public string ServerName
        {
            get { return mServerName; }
            set { mServerName = value; mServerLabel.Text = string.Format("{0} {1}", mServerName, mServerDescription).Trim(); }
        }

        public string ServerDescription
        {
            get { return mServerDescription; }
            set { mServerDescription = value; mServerLabel.Text = string.Format("{0} {1}", mServerName, mServerDescription).Trim(); }
        }

        public string UserName
        {
            get { return mUserNameTextBox.Text; }
            set { mUserNameTextBox.Text = value; }
        }

        public string Password
        {
            get { return mPasswordTextBox.Text; }
            set { mPasswordTextBox.Text = value; }
        }
    }
}
