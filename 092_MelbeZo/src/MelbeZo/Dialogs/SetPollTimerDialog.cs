using System;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;
using MelbeZo.Globals;

namespace MelbeZo.Communication_Settings
{
    /// <summary>Sets the polling period of the live view (Communication.gPollTimer, in milliseconds).</summary>
    public class SetPollTimerDialog : Form
    {
        private Label lblPollTimer = new Label();
        private NumericUpDown numPollTimer = new NumericUpDown();
        private Button btnOk = new Button();
        private Button btnCancel = new Button();

        public SetPollTimerDialog()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(280, 90);
            lblPollTimer.SetBounds(12, 15, 150, 20);
            numPollTimer.SetBounds(170, 12, 96, 21);
            numPollTimer.Minimum = 500;
            numPollTimer.Maximum = 60000;
            numPollTimer.Increment = 500;
            numPollTimer.Value = Math.Max(numPollTimer.Minimum, Math.Min(numPollTimer.Maximum, Communication.gPollTimer));
            btnOk.SetBounds(110, 52, 75, 25);
            btnCancel.SetBounds(191, 52, 75, 25);
            btnOk.Click += new EventHandler(btnOk_Click);
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnOk;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lblPollTimer, numPollTimer, btnOk, btnCancel });

            Text = Program.m_ResourceManager.GetString("PT_01_Title");
            lblPollTimer.Text = Program.m_ResourceManager.GetString("PT_lblPollTimer");
            btnOk.Text = Program.m_ResourceManager.GetString("PT_btnOk");
            btnCancel.Text = Program.m_ResourceManager.GetString("PT_btnCancel");
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            Communication.gPollTimer = Convert.ToInt32(numPollTimer.Value);
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
