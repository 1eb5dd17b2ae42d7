using System.Drawing;
using System.Windows.Forms;

namespace P30DModEditor.RnDSupport
{
    /// <summary>
    /// login for the development functions. The accounts for it are not part of this program,
    /// so no login is accepted: the result is never OK.
    /// </summary>
    public class FORM_RnDLogin : Form
    {
        private readonly TextBox tbUser = new TextBox();
        private readonly TextBox tbPassword = new TextBox();

        public FORM_RnDLogin()
        {
            Text = "Login";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new Size(300, 110);
            tbUser.SetBounds(12, 12, 276, 24);
            tbPassword.SetBounds(12, 42, 276, 24);
            tbPassword.UseSystemPasswordChar = true;
            Button btnOK = new Button();
            btnOK.Text = "OK";
            btnOK.SetBounds(132, 76, 76, 26);
            btnOK.DialogResult = DialogResult.Abort;
            Button btnCancel = new Button();
            btnCancel.Text = "Cancel";
            btnCancel.SetBounds(212, 76, 76, 26);
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnOK;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { tbUser, tbPassword, btnOK, btnCancel });
        }

        public DialogResult DoLogin(Form _frmParent)
        {
            StartPosition = FormStartPosition.CenterParent;
            DialogResult result = ShowDialog(_frmParent);
            if (result == DialogResult.Abort)
            {
                MessageBox.Show(_frmParent, P30DMEdt.ResourceManager.GetString("MSGAuthorizationRequired"), Text);
            }
            return (result == DialogResult.OK) ? DialogResult.Abort : result;
        }
    }
}
