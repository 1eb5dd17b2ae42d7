using System;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;

namespace MelbeZo.Help
{
    /// <summary>Product name, version and copyright.</summary>
    public class AboutDialog : Form
    {
        public AboutDialog()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 170);
            Text = Program.m_ResourceManager.GetString("AF_01_Title");
            Label lblProductName = new Label { Text = Program.m_ResourceManager.GetString("AF_lblProductName"), Bounds = new Rectangle(12, 12, 336, 20) };
            Label lblVersion = new Label { Text = Program.m_ResourceManager.GetString("AF_lblVersion") + " " + Utils.AppAssemblyInfo.AssemblyVersionShort, Bounds = new Rectangle(12, 36, 336, 20) };
            Label lblCopyright = new Label { Text = Program.m_ResourceManager.GetString("AF_lblCopyright"), Bounds = new Rectangle(12, 60, 336, 20) };
            Label lblWarning = new Label { Text = Program.m_ResourceManager.GetString("AF_lblWarning"), Bounds = new Rectangle(12, 84, 336, 40) };
            Button btnOk = new Button { Text = Program.m_ResourceManager.GetString("AF_btnOk"), Bounds = new Rectangle(273, 133, 75, 25), DialogResult = DialogResult.OK };
            AcceptButton = btnOk;
            Controls.AddRange(new Control[] { lblProductName, lblVersion, lblCopyright, lblWarning, btnOk });
        }
    }
}
