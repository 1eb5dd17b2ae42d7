using System;
using System.Drawing;
using System.Windows.Forms;
using MelbeZo.Main;
using MelbeZo.Globals;

namespace MelbeZo.Scheme_Editor
{
    /// <summary>Asks the text of a custom text node and its font name, style and size.</summary>
    public class InsertTextDialog : Form
    {
        private TextBox txtText = new TextBox();
        private ComboBox cboFontName = new ComboBox();
        private ComboBox cboFontStyle = new ComboBox();
        private ComboBox cboFontSize = new ComboBox();
        private GroupBox grpFont = new GroupBox();
        private Button btnOk = new Button();
        private Button btnCancel = new Button();

        public string CurrentText { set { txtText.Text = value; } }
        public string CurrentFontName { set { cboFontName.Text = value; } }
        public FontStyle CurrentFontSyle { set { cboFontStyle.SelectedIndex = value == FontStyle.Bold ? 1 : (value == FontStyle.Italic ? 2 : 0); } }
        public int CurrentFontSize { set { cboFontSize.Text = value.ToString(); } }

        public string TextToBeInserted { get { return txtText.Text; } }
        public string SelectedFontName { get { return cboFontName.Text; } }
        public FontStyle SelectedFontStyle { get { return cboFontStyle.SelectedIndex == 1 ? FontStyle.Bold : (cboFontStyle.SelectedIndex == 2 ? FontStyle.Italic : FontStyle.Regular); } }
        public int SelectedFontSize { get { return Convert.ToInt32(cboFontSize.Text); } }

        public InsertTextDialog()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(320, 210);
            txtText.SetBounds(12, 12, 296, 50);
            txtText.Multiline = true;
            grpFont.SetBounds(12, 70, 296, 95);
            cboFontName.SetBounds(10, 20, 276, 21);
            foreach (FontFamily family in FontFamily.Families)
            {
                cboFontName.Items.Add(family.Name);
            }
            cboFontName.Text = TB_FONT_NAME;
            cboFontStyle.SetBounds(10, 50, 140, 21);
            cboFontStyle.DropDownStyle = ComboBoxStyle.DropDownList;
            cboFontStyle.Items.AddRange(new object[] { Get("IT_Font_Style_Normal"), Get("IT_Font_Style_Bold"), Get("IT_Font_Style_Italic") });
            cboFontStyle.SelectedIndex = 0;
            cboFontSize.SetBounds(160, 50, 126, 21);
            for (int i = 6; i <= 36; i += 2)
            {
                cboFontSize.Items.Add(i.ToString());
            }
            cboFontSize.Text = "10";
            grpFont.Controls.AddRange(new Control[] { cboFontName, cboFontStyle, cboFontSize });
            btnOk.SetBounds(152, 175, 75, 25);
            btnCancel.SetBounds(233, 175, 75, 25);
            btnOk.Click += new EventHandler(btnOk_Click);
            btnCancel.DialogResult = DialogResult.Cancel;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { txtText, grpFont, btnOk, btnCancel });

            Text = Get("IT_01_Title");
            grpFont.Text = Get("IT_grpFont");
            btnOk.Text = Get("IT_btnOk");
            btnCancel.Text = Get("IT_btnCancel");
        }

        private const string TB_FONT_NAME = "Arial";

        private static string Get(string key)
        {
            return Program.m_ResourceManager.GetString(key);
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            int i32Size;
            if (txtText.Text.Trim().Length == 0)
            {
                MsgBox.Show(Get("IT_ERR_MSG_TO_ENTER_TEXT"), MsgType.Error, MsgBoxButtons.Ok);
                return;
            }
            if (cboFontName.Text.Length == 0)
            {
                MsgBox.Show(Get("IT_ERR_MSG_SELECT_FONT_NAME"), MsgType.Error, MsgBoxButtons.Ok);
                return;
            }
            if (!int.TryParse(cboFontSize.Text, out i32Size) || i32Size <= 0)
            {
                MsgBox.Show(Get("IT_ERR_MSG_SELECT_FONT_SIZE"), MsgType.Error, MsgBoxButtons.Ok);
                return;
            }
            DialogResult = DialogResult.OK;
            Close();
        }
    }
}
