using System;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;
using MelbeZo.Globals;

namespace Set_Busbar_Prop
{
    /// <summary>
    /// Gives a busbar one of the relay's busbar numbers (1 to the maximum). Only numbers not yet
    /// used are offered; the chosen number is returned in i32RetSelBusBar.
    /// </summary>
    public class SetBusbarPropertiesDialog : Form
    {
        public int i32RetSelBusBar;

        private bool inEditMode;
        private Label lblSelectBusbar = new Label();
        private ComboBox cboBusbar = new ComboBox();
        private Button btnApply = new Button();
        private Button btnCancel = new Button();

        public SetBusbarPropertiesDialog(bool[] boUsedBusbarList, int i32MaxNoOfBusbars)
        {
            InitializeComponent();
            ChangeLanguage();
            for (int i32BbIndex = 0; i32BbIndex < i32MaxNoOfBusbars; i32BbIndex++)
            {
                if (null == boUsedBusbarList || i32BbIndex >= boUsedBusbarList.Length || false == boUsedBusbarList[i32BbIndex])
                {
                    cboBusbar.Items.Add(PREFIX.BUSBAR_NODE_TEXT + (i32BbIndex + 1).ToString());
                }
            }
            if (0 != cboBusbar.Items.Count)
            {
                cboBusbar.SelectedIndex = 0;
            }
        }

        private void InitializeComponent()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(280, 90);
            lblSelectBusbar.SetBounds(12, 15, 120, 20);
            cboBusbar.SetBounds(140, 12, 126, 21);
            cboBusbar.DropDownStyle = ComboBoxStyle.DropDownList;
            btnApply.SetBounds(110, 52, 75, 25);
            btnCancel.SetBounds(191, 52, 75, 25);
            btnApply.Click += new EventHandler(btnApply_Click);
            btnCancel.Click += new EventHandler(btnCancel_Click);
            AcceptButton = btnApply;
            Controls.AddRange(new Control[] { lblSelectBusbar, cboBusbar, btnApply, btnCancel });
        }

        /// <summary>Preselects the busbar with this number, when it is offered.</summary>
        public void SetSelected(int i32SelBusbar)
        {
            for (int i = 0; i < cboBusbar.Items.Count; i++)
            {
                if (i32SelBusbar == Convert.ToInt32(cboBusbar.Items[i].ToString().Substring(PREFIX.BUSBAR_NODE_TEXT.Length)))
                {
                    cboBusbar.SelectedIndex = i;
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
            if (-1 == cboBusbar.SelectedIndex)
            {
                MsgBox.Show(MSG.MAX_NO_OF_BUSBARS_REACHED, MsgType.Error, MsgBoxButtons.Ok);
                return;
            }
            i32RetSelBusBar = Convert.ToInt32(cboBusbar.SelectedItem.ToString().Substring(PREFIX.BUSBAR_NODE_TEXT.Length));
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (inEditMode || DialogResult.OK == MsgBox.Show(MSG.CANCEL_BB_GRP_CREATION, MsgType.Error, MsgBoxButtons.OkCancel))
            {
                DialogResult = DialogResult.Cancel;
                Close();
            }
        }

        private void ChangeLanguage()
        {
            Text = Program.m_ResourceManager.GetString("BP_01_Title");
            lblSelectBusbar.Text = Program.m_ResourceManager.GetString("BP_lblSelectBusbar");
            btnApply.Text = Program.m_ResourceManager.GetString("BP_btnApply");
            btnCancel.Text = Program.m_ResourceManager.GetString("BP_btnCancel");
        }
    }
}
