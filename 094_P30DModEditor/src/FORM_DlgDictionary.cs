using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace P30DModEditor
{
    /// <summary>
    /// shows a data model dictionary: a text file with one entry a line, reference text and
    /// regional text separated by a tab or ';'
    /// </summary>
    public class FORM_DlgDictionary : Form
    {
        private readonly DataGridView dgvDictionary = new DataGridView();
        private readonly Form m_frmParent;

        public FORM_DlgDictionary(string _strFontName, Form _frmParent)
        {
            m_frmParent = _frmParent;
            Text = P30DMEdt.ResourceManager.GetString("DLGDMDict");
            ClientSize = new Size(640, 480);
            dgvDictionary.Dock = DockStyle.Fill;
            dgvDictionary.AllowUserToAddRows = false;
            dgvDictionary.ReadOnly = true;
            dgvDictionary.Font = new Font(_strFontName, dgvDictionary.Font.Size);
            dgvDictionary.Columns.Add("colRef", P30DMEdt.ResourceManager.GetString("STR_RefDescription"));
            dgvDictionary.Columns.Add("colReg", P30DMEdt.ResourceManager.GetString("STR_RegLanguage"));
            Controls.Add(dgvDictionary);
            FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; Hide(); } };
        }

        public int openDmdictDictionary(string _strFile, out string _strError)
        {
            _strError = "";
            try
            {
                dgvDictionary.Rows.Clear();
                foreach (string strLine in File.ReadAllLines(_strFile, Encoding.Default))
                {
                    if (strLine.Trim().Length == 0)
                    {
                        continue;
                    }
                    string[] split = strLine.Split(new char[] { '\t', ';' }, 2);
                    dgvDictionary.Rows.Add(split[0], split.Length > 1 ? split[1] : "");
                }
            }
            catch (Exception ex)
            {
                _strError = ex.Message;
                return -1;
            }
            Text = P30DMEdt.ResourceManager.GetString("DLGDMDict") + " - " + Path.GetFileName(_strFile);
            return 0;
        }

        public void ShowDictionary()
        {
            if (!Visible)
            {
                Show(m_frmParent);
            }
            BringToFront();
        }
    }
}
