using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace TORVATRA.Dialog.Language
{
    /// <summary>
    /// Lets the user pick the program's language among the available ones; OK switches to it.
    /// </summary>
    public class LanguageDialog : Form
    {
        private ComboBox mLanguageComboBox;
        private Button mOkButton;
        private Button mCancelButton;

        public LanguageDialog()
        {
            mLanguageComboBox = new ComboBox();
            mOkButton = new Button();
            mCancelButton = new Button();

            mLanguageComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            mLanguageComboBox.Location = new Point(12, 20);
            mLanguageComboBox.Size = new Size(260, 21);
            mLanguageComboBox.DisplayMember = "Value";
            mLanguageComboBox.ValueMember = "Key";
            foreach (KeyValuePair<string, string> language in LanguageResources.AvailableLanguages)
            {
                mLanguageComboBox.Items.Add(language);
                if (language.Key == LanguageResources.Language)
                {
                    mLanguageComboBox.SelectedItem = language;
                }
            }

            mOkButton.DialogResult = DialogResult.OK;
            mOkButton.Location = new Point(116, 60);
            mOkButton.Text = LanguageResources.GetString("OK");
            mOkButton.Click += (s, e) =>
            {
                if (mLanguageComboBox.SelectedItem != null)
                {
                    LanguageResources.Language = ((KeyValuePair<string, string>)mLanguageComboBox.SelectedItem).Key;
                }
            };

            mCancelButton.DialogResult = DialogResult.Cancel;
            mCancelButton.Location = new Point(197, 60);
            mCancelButton.Text = LanguageResources.GetString("Cancel");

            AcceptButton = mOkButton;
            CancelButton = mCancelButton;
            ClientSize = new Size(284, 95);
            Controls.Add(mLanguageComboBox);
            Controls.Add(mOkButton);
            Controls.Add(mCancelButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString("Language");
        }
    }
}
