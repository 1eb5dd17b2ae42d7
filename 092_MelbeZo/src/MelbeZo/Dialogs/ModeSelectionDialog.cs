using System;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;
using MelbeZo.Globals;

namespace MelbeZo.Communication_Settings
{
    /// <summary>Asks the relay mode (one box or three boxes) and model of a new scheme.</summary>
    public class ModeSelectionDialog : Form
    {
        public teP746Mode gSelP746Mode = teP746Mode.One_Box_Mode;
        public teIED gSelIED = teIED.P746_1K_IED;

        private GroupBox grpMode = new GroupBox();
        private RadioButton rdoOneBoxMode = new RadioButton();
        private RadioButton rdoThreeBoxMode = new RadioButton();
        private GroupBox grpIED = new GroupBox();
        private ComboBox cboIED = new ComboBox();
        private Button btnOk = new Button();
        private Button btnCancel = new Button();

        public ModeSelectionDialog()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(300, 200);
            grpMode.SetBounds(12, 12, 276, 75);
            rdoOneBoxMode.SetBounds(10, 20, 250, 22);
            rdoThreeBoxMode.SetBounds(10, 45, 250, 22);
            rdoOneBoxMode.Checked = true;
            grpMode.Controls.AddRange(new Control[] { rdoOneBoxMode, rdoThreeBoxMode });
            grpIED.SetBounds(12, 95, 276, 55);
            cboIED.SetBounds(10, 20, 250, 21);
            cboIED.DropDownStyle = ComboBoxStyle.DropDownList;
            foreach (teIED eIED in new[] { teIED.P746_1K_IED, teIED.P746_1M_IED, teIED.P746_2M_IED })
            {
                cboIED.Items.Add(STR.ToCustomString(eIED));
            }
            cboIED.SelectedIndex = 0;
            grpIED.Controls.Add(cboIED);
            btnOk.SetBounds(132, 163, 75, 25);
            btnCancel.SetBounds(213, 163, 75, 25);
            btnOk.Click += new EventHandler(btnOk_Click);
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnOk;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { grpMode, grpIED, btnOk, btnCancel });

            Text = Program.m_ResourceManager.GetString("MS_01_Title");
            grpMode.Text = Program.m_ResourceManager.GetString("MS_grpMode");
            rdoOneBoxMode.Text = Program.m_ResourceManager.GetString("MS_rdoOneBoxMode");
            rdoThreeBoxMode.Text = Program.m_ResourceManager.GetString("MS_rdoThreeBoxMode");
            grpIED.Text = Program.m_ResourceManager.GetString("MS_grpIED");
            btnOk.Text = Program.m_ResourceManager.GetString("MS_btnOk");
            btnCancel.Text = Program.m_ResourceManager.GetString("MS_btnCancel");
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            gSelP746Mode = rdoThreeBoxMode.Checked ? teP746Mode.Three_Box_Mode : teP746Mode.One_Box_Mode;
            gSelIED = (teIED)(cboIED.SelectedIndex + (int)teIED.P746_1K_IED);
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
