using System;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;
using MelbeZo.Globals;

namespace Set_Fdr_Grp_Prop
{
    /// <summary>
    /// Links a feeder group to one of the relay's feeders. Only feeders not yet linked are offered,
    /// numbered from 1; the chosen number is returned in i32RetSelFeeder.
    /// </summary>
    public class SetFeederGroupPropertiesDialog : Form
    {
        public int i32RetSelFeeder;

        private bool inEditMode;
        private Label lblFeederGrpType = new Label();
        private Label lblFeederGrpTypeValue = new Label();
        private Label lblSelectFeeder = new Label();
        private ComboBox cboFeeder = new ComboBox();
        private GroupBox grpAssociateWithP746 = new GroupBox();
        private Button btnApply = new Button();
        private Button btnCancel = new Button();

        public SetFeederGroupPropertiesDialog(bool[] boLinkedFdrList, int i32FdrGrpTypeIndex)
        {
            InitializeComponent();
            ChangeLanguage();
            lblFeederGrpTypeValue.Text = Program.m_ResourceManager.GetString("FGP_FDR_GRP_LABEL_PREFIX") + (i32FdrGrpTypeIndex + 1).ToString();
            if (null != boLinkedFdrList)
            {
                for (int i32FdrIndex = 0; i32FdrIndex < boLinkedFdrList.Length; i32FdrIndex++)
                {
                    if (false == boLinkedFdrList[i32FdrIndex])
                    {
                        cboFeeder.Items.Add(PREFIX.FEEDER_NODE_TEXT + (i32FdrIndex + 1).ToString());
                    }
                }
                if (0 != cboFeeder.Items.Count)
                {
                    cboFeeder.SelectedIndex = 0;
                }
            }
        }

        private void InitializeComponent()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(300, 150);
            lblFeederGrpType.SetBounds(12, 12, 130, 20);
            lblFeederGrpTypeValue.SetBounds(150, 12, 130, 20);
            grpAssociateWithP746.SetBounds(12, 38, 276, 60);
            lblSelectFeeder.SetBounds(10, 24, 120, 20);
            cboFeeder.SetBounds(140, 21, 126, 21);
            cboFeeder.DropDownStyle = ComboBoxStyle.DropDownList;
            grpAssociateWithP746.Controls.Add(lblSelectFeeder);
            grpAssociateWithP746.Controls.Add(cboFeeder);
            btnApply.SetBounds(132, 112, 75, 25);
            btnCancel.SetBounds(213, 112, 75, 25);
            btnApply.Click += new EventHandler(btnApply_Click);
            btnCancel.Click += new EventHandler(btnCancel_Click);
            AcceptButton = btnApply;
            Controls.AddRange(new Control[] { lblFeederGrpType, lblFeederGrpTypeValue, grpAssociateWithP746, btnApply, btnCancel });
        }

        /// <summary>Preselects the feeder with this number, when it is offered.</summary>
        public void SetSelected(int i32SelFeeder)
        {
            for (int i = 0; i < cboFeeder.Items.Count; i++)
            {
                if (i32SelFeeder == Convert.ToInt32(cboFeeder.Items[i].ToString().Substring(PREFIX.FEEDER_NODE_TEXT.Length)))
                {
                    cboFeeder.SelectedIndex = i;
                    break;
                }
            }
        }

        public void SetEditMode(bool on)
        {
            inEditMode = on;
        }

        private void btnApply_Click(object sender, EventArgs e)
        {
            if (-1 == cboFeeder.SelectedIndex)
            {
                MsgBox.Show(MSG.MAX_NO_OF_FDRS_REACHED, MsgType.Error, MsgBoxButtons.Ok);
                return;
            }
            i32RetSelFeeder = Convert.ToInt32(cboFeeder.SelectedItem.ToString().Substring(PREFIX.FEEDER_NODE_TEXT.Length));
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Editing an existing group closes without asking. A new group needs confirmation.
            if (inEditMode || DialogResult.OK == MsgBox.Show(MSG.CANCEL_FDR_GRP, MsgType.Error, MsgBoxButtons.OkCancel))
            {
                DialogResult = DialogResult.Cancel;
                Close();
            }
        }

        private void ChangeLanguage()
        {
            Text = Program.m_ResourceManager.GetString("FGP_01_Title");
            lblFeederGrpType.Text = Program.m_ResourceManager.GetString("FGP_lblFeederGrpType");
            lblSelectFeeder.Text = Program.m_ResourceManager.GetString("FGP_lblSelectFeeder");
            grpAssociateWithP746.Text = Program.m_ResourceManager.GetString("FGP_grpAssociateWithP746");
            btnApply.Text = Program.m_ResourceManager.GetString("FGP_btnApply");
            btnCancel.Text = Program.m_ResourceManager.GetString("FGP_btnCancel");
        }
    }
}
