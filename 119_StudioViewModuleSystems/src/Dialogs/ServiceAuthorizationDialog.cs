using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Melrovex.V12010163
{
    /// <summary>
    /// Asks for the login and password of the location (server or share) that the data-model
    /// service could not reach.
    /// </summary>
    public class ServiceAuthorizationDialog : Form
    {
        private readonly TextBox mUserNameTextBox = new TextBox();
        private readonly TextBox mPasswordTextBox = new TextBox();

        public ServiceAuthorizationDialog(string serverName)
        {
            Label serverLabel = new Label { Location = new Point(12, 10), Size = new Size(260, 30), Text = serverName };
            Label userNameLabel = new Label { AutoSize = true, Location = new Point(12, 48), Text = LanguageResources.GetString("UserName") };
            Label passwordLabel = new Label { AutoSize = true, Location = new Point(12, 76), Text = LanguageResources.GetString("Password") };
            Button okButton = new Button { DialogResult = DialogResult.OK, Location = new Point(116, 105), Text = LanguageResources.GetString("OK") };
            Button cancelButton = new Button { DialogResult = DialogResult.Cancel, Location = new Point(197, 105), Text = LanguageResources.GetString("Cancel") };
            mUserNameTextBox.SetBounds(100, 45, 172, 20);
            mPasswordTextBox.SetBounds(100, 73, 172, 20);
            mPasswordTextBox.UseSystemPasswordChar = true;

            AcceptButton = okButton;
            CancelButton = cancelButton;
            ClientSize = new Size(284, 140);
            Controls.AddRange(new Control[] { serverLabel, userNameLabel, mUserNameTextBox, passwordLabel, mPasswordTextBox, okButton, cancelButton });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString("ServerRequested");
        }

        public string UserName
        {
            get { return mUserNameTextBox.Text; }
        }

        public string Password
        {
            get { return mPasswordTextBox.Text; }
        }
    }
}
