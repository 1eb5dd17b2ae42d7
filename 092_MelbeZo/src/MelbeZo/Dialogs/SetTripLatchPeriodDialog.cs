using System;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;

namespace MelbeZo.Communication_Settings
{
    /// <summary>Sets how long a trip stays shown in the live view (Communication.gTripLatchPeriod, entered in seconds).</summary>
    public class SetTripLatchPeriodDialog : Form
    {
        private Label lblPeriod = new Label();
        private NumericUpDown numPeriod = new NumericUpDown();
        private Button btnOk = new Button();
        private Button btnCancel = new Button();

        public SetTripLatchPeriodDialog()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(280, 90);
            lblPeriod.SetBounds(12, 15, 150, 20);
            numPeriod.SetBounds(170, 12, 96, 21);
            numPeriod.Minimum = 1;
            numPeriod.Maximum = 3600;
            numPeriod.Value = Math.Max(1, Math.Min(3600, Communication.gTripLatchPeriod / 1000));
            btnOk.SetBounds(110, 52, 75, 25);
            btnCancel.SetBounds(191, 52, 75, 25);
            btnOk.Click += new EventHandler(btnOk_Click);
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnOk;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lblPeriod, numPeriod, btnOk, btnCancel });

            Text = Program.m_ResourceManager.GetString("STP_Set_Trip_Latch_Period");
            lblPeriod.Text = Program.m_ResourceManager.GetString("STP_Set_Trip_Latch_Period_Sec");
            btnOk.Text = Program.m_ResourceManager.GetString("PT_btnOk");
            btnCancel.Text = Program.m_ResourceManager.GetString("PT_btnCancel");
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            Communication.gTripLatchPeriod = Convert.ToInt32(numPeriod.Value) * 1000;
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
