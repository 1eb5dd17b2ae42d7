using System.Drawing;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;

namespace TORVATRA.Dialog.Others
{
    /// <summary>
    /// Shows the program's name and version.
    /// </summary>
    public class AboutDialog : Form
    {
        private Label mProductLabel;
        private Button mOkButton;

        public AboutDialog()
        {
            mProductLabel = new Label();
            mOkButton = new Button();

            mProductLabel.AutoSize = true;
            mProductLabel.Location = new Point(12, 20);
            mProductLabel.Text = string.Format("{0} V{1}", VersionInfo.AssemblyProduct, VersionInfo.AssemblyVersionShortWithStage);

            mOkButton.DialogResult = DialogResult.OK;
            mOkButton.Location = new Point(197, 60);
            mOkButton.Text = LanguageResources.GetString("OK");

            AcceptButton = mOkButton;
            ClientSize = new Size(284, 95);
            Controls.Add(mProductLabel);
            Controls.Add(mOkButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = LanguageResources.GetString("About");
        }
    }
}
