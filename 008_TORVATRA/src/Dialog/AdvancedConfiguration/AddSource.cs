using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using TORVATRA.Configuration;
using TORVATRA.Configuration.DMsServerAuth;

namespace TORVATRA.Dialog.AdvancedConfiguration
{
    /// <summary>
    /// Adds a data-model server to the list or edits one: protocol (ftp 0, http 1, https 2), path without the
    /// protocol, description and, for a protected server, the user name and password. A path already in the list,
    /// or one naming the reserved servers file, is refused.
    /// </summary>
    internal class AddSource : Form
    {
        private static readonly string[] mProtocols = { "ftp", "http", "https" };

        private readonly AddSourceDialogStartOption mStartOption;
        private readonly string mEditedPath;
        private readonly DMsServerAuthBase mAuthObject;
        private ComboBox mProtocolComboBox;
        private TextBox mPathTextBox;
        private TextBox mDescriptionTextBox;
        private TextBox mUserNameTextBox;
        private TextBox mPasswordTextBox;
        private Label mErrorLabel;
        private Button mOkButton;
        private Button mCancelButton;

        public AddSource(AddSourceDialogStartOption startOption)
        {
            mStartOption = startOption;
            InitializeComponent();
            mProtocolComboBox.SelectedIndex = 1;
        }

        public AddSource(string path, int protocolIndex, string description, DMsServerAuthBase authObject)
            : this(AddSourceDialogStartOption.Edit)
        {
            mEditedPath = path;
            mAuthObject = authObject;
            mPathTextBox.Text = path;
            mProtocolComboBox.SelectedIndex = protocolIndex;
            mDescriptionTextBox.Text = description;
            DMsServerStdAuth stdAuth = authObject as DMsServerStdAuth;
            if (stdAuth != null)
            {
                mUserNameTextBox.Text = stdAuth.Username;
                mPasswordTextBox.Text = stdAuth.Password;
            }
        }

        public List<DMsServer> SourcesList { get; set; }

        public string ForbiddenServerName { get; set; }

        public DMsServer GetNewSource()
        {
            DMsServerAuthBase authObject = mAuthObject as DMsServerOAuth2WithJWTAuth;
            if (mUserNameTextBox.Text.Length > 0)
            {
                authObject = new DMsServerStdAuth(mUserNameTextBox.Text, mPasswordTextBox.Text);
            }
            return new DMsServer(mPathTextBox.Text.Trim(), mProtocols[mProtocolComboBox.SelectedIndex], mDescriptionTextBox.Text, authObject, true);
        }

        private void mOkButton_Click(object sender, EventArgs e)
        {
            string path = mPathTextBox.Text.Trim().TrimEnd('/');
            mErrorLabel.Text = string.Empty;
            if (path.Length == 0)
            {
                mErrorLabel.Text = LanguageResources.GetString("EmptyPath");
                return;
            }
            if (!string.IsNullOrEmpty(ForbiddenServerName) && path.EndsWith("/" + ForbiddenServerName, StringComparison.OrdinalIgnoreCase))
            {
                mErrorLabel.Text = LanguageResources.GetString("ForbiddenServerName");
                return;
            }
            bool edited = mStartOption == AddSourceDialogStartOption.Edit && path.Equals(mEditedPath, StringComparison.OrdinalIgnoreCase);
            if (!edited && SourcesList != null && SourcesList.Exists(s => s.Path.Trim().TrimEnd('/').Equals(path, StringComparison.OrdinalIgnoreCase)))
            {
                mErrorLabel.Text = LanguageResources.GetString("SourceAlreadyExists");
                return;
            }
            DialogResult = DialogResult.OK;
        }

        private void InitializeComponent()
        {
            mProtocolComboBox = new ComboBox();
            mPathTextBox = new TextBox();
            mDescriptionTextBox = new TextBox();
            mUserNameTextBox = new TextBox();
            mPasswordTextBox = new TextBox();
            mErrorLabel = new Label();
            mOkButton = new Button();
            mCancelButton = new Button();

            string[] labels = { "Protocol", "Path", "Description", "UserName", "Password" };
            Control[] fields = { mProtocolComboBox, mPathTextBox, mDescriptionTextBox, mUserNameTextBox, mPasswordTextBox };
            for (int i = 0; i < fields.Length; i++)
            {
                Label label = new Label();
                label.AutoSize = true;
                label.Location = new Point(12, 15 + i * 28);
                label.Text = LanguageResources.GetString(labels[i]);
                fields[i].Location = new Point(110, 12 + i * 28);
                fields[i].Size = new Size(262, 20);
                Controls.Add(label);
                Controls.Add(fields[i]);
            }
            mProtocolComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            mProtocolComboBox.Items.AddRange(mProtocols);
            mPasswordTextBox.UseSystemPasswordChar = true;

            mErrorLabel.AutoSize = true;
            mErrorLabel.ForeColor = Color.Red;
            mErrorLabel.Location = new Point(12, 155);

            mOkButton.Location = new Point(216, 180);
            mOkButton.Text = LanguageResources.GetString("OK");
            mOkButton.Click += mOkButton_Click;

            mCancelButton.DialogResult = DialogResult.Cancel;
            mCancelButton.Location = new Point(297, 180);
            mCancelButton.Text = LanguageResources.GetString("Cancel");

            AcceptButton = mOkButton;
            CancelButton = mCancelButton;
            ClientSize = new Size(384, 215);
            Controls.Add(mErrorLabel);
            Controls.Add(mOkButton);
            Controls.Add(mCancelButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString(mStartOption == AddSourceDialogStartOption.Add ? "AddSource" : "EditSource");
        }
    }
}
