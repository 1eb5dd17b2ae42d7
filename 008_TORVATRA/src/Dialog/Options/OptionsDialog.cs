using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using TORVATRA.Dialog.AdvancedConfiguration;

namespace TORVATRA.Dialog.Options
{
    /// <summary>
    /// The wizard's options: the list of data-model servers (the advanced configuration).
    /// </summary>
    public class OptionsDialog : Form
    {
        private Button mServersButton;
        private Button mOkButton;

        public OptionsDialog()
        {
            mServersButton = new Button();
            mOkButton = new Button();

            mServersButton.Location = new Point(12, 20);
            mServersButton.Size = new Size(260, 25);
            mServersButton.Text = string.Format("{0}...", LanguageResources.GetString("AdvancedConfiguration"));
            mServersButton.Click += mServersButton_Click;

            mOkButton.DialogResult = DialogResult.OK;
            mOkButton.Location = new Point(197, 60);
            mOkButton.Text = LanguageResources.GetString("OK");

            AcceptButton = mOkButton;
            ClientSize = new Size(284, 95);
            Controls.Add(mServersButton);
            Controls.Add(mOkButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString("Options");
        }

        private void mServersButton_Click(object sender, EventArgs e)
        {
            using (AdvancedConfigurationSite dialog = new AdvancedConfigurationSite())
            {
                dialog.ShowDialog(this);
            }
        }
    }
}
