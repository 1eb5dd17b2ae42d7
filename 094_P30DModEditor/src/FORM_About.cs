using System.Drawing;
using System.Windows.Forms;

namespace P30DModEditor
{
    /// <summary>
    /// name and version of the program
    /// </summary>
    public class FORM_About : Form
    {
        public FORM_About(Form _frmParent)
        {
            Text = "About";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(320, 120);
            Label lbl = new Label();
            lbl.SetBounds(12, 12, 296, 60);
            lbl.Text = Application.ProductName + System.Environment.NewLine + "Version " + Application.ProductVersion;
            Button btnOK = new Button();
            btnOK.Text = "OK";
            btnOK.SetBounds(232, 84, 76, 26);
            btnOK.DialogResult = DialogResult.OK;
            AcceptButton = btnOK;
            Controls.AddRange(new Control[] { lbl, btnOK });
        }
    }
}
