using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using TORVATRA.Configuration;

namespace TORVATRA.Dialog.Template
{
    /// <summary>
    /// Asks for the name of a new template; a name that is empty or already in the templates file is refused.
    /// </summary>
    internal class TemplateDialog : Form
    {
        private readonly DMsTemplatesFile mTemplatesFile;
        private Label mNameLabel;
        private TextBox mNameTextBox;
        private Label mErrorLabel;
        private Button mOkButton;
        private Button mCancelButton;

        public TemplateDialog(DMsTemplatesFile templatesFile)
        {
            mTemplatesFile = templatesFile;
            mNameLabel = new Label();
            mNameTextBox = new TextBox();
            mErrorLabel = new Label();
            mOkButton = new Button();
            mCancelButton = new Button();

            mNameLabel.AutoSize = true;
            mNameLabel.Location = new Point(12, 15);
            mNameLabel.Text = LanguageResources.GetString("Template");

            mNameTextBox.Location = new Point(12, 35);
            mNameTextBox.Size = new Size(260, 20);

            mErrorLabel.AutoSize = true;
            mErrorLabel.ForeColor = Color.Red;
            mErrorLabel.Location = new Point(12, 62);

            mOkButton.Location = new Point(116, 90);
            mOkButton.Text = LanguageResources.GetString("OK");
            mOkButton.Click += mOkButton_Click;

            mCancelButton.DialogResult = DialogResult.Cancel;
            mCancelButton.Location = new Point(197, 90);
            mCancelButton.Text = LanguageResources.GetString("Cancel");

            AcceptButton = mOkButton;
            CancelButton = mCancelButton;
            ClientSize = new Size(284, 125);
            Controls.Add(mNameLabel);
            Controls.Add(mNameTextBox);
            Controls.Add(mErrorLabel);
            Controls.Add(mOkButton);
            Controls.Add(mCancelButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString("SaveTemplate");
        }

        /// <summary>
        /// The name of the template to create.
        /// </summary>
        public string Template
        {
            get { return mNameTextBox.Text.Trim(); }
            set { mNameTextBox.Text = value; }
        }

        private void mOkButton_Click(object sender, EventArgs e)
        {
            string error = mTemplatesFile.CheckTemplateName(mTemplatesFile.ReadTemplatesXmlFile(), Template);
            mErrorLabel.Text = error;
            if (string.IsNullOrEmpty(error))
            {
                DialogResult = DialogResult.OK;
            }
        }
    }
}
