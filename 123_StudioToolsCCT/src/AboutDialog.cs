using System.Drawing;
using System.Windows.Forms;
using Studio.Classes;
using UserCurveTool.Languages;

namespace Studio.Tools.CCT
{
    /// <summary>
    /// Help > About: product, version and copyright of the curve tool.
    /// </summary>
    public class AboutDialog : Form
    {
        public AboutDialog()
        {
            Text = LanguageResources.GetString("&About").Replace("&", string.Empty);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 140);
            Label info = new Label
            {
                Dock = DockStyle.Fill,
                TextAlign = ContentAlignment.MiddleCenter,
                Text = string.Format("{0}\n{1} {2} {3}\n{4}",
                    LanguageResources.GetString("FennoZaPx40UserProgrammableCurveTool"),
                    LanguageResources.GetString("Version"), ApplicationInfo.AssemblyReleaseVersionShort,
                    ApplicationInfo.AssemblyConfiguration, ApplicationInfo.AssemblyCopyright)
            };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
            Controls.Add(info);
            Controls.Add(ok);
            AcceptButton = ok;
        }
    }
}
