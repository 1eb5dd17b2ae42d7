using System;
using System.Drawing;
using System.Windows.Forms;
using CsDMod;

namespace P30DModEditor
{
    /// <summary>
    /// the IEC 103 addressing (FUN/INF) of all parameters; an edited cell is written into the
    /// data model and noted as change of the parameter
    /// </summary>
    public class FORM_EditFUNINF : Form
    {
        private readonly dataModel m_DMod;
        private readonly CDModGUI m_DModGUI;
        private readonly DataGridView dgvFUNINF = new DataGridView();
        private bool m_bFilling;

        public FORM_EditFUNINF(dataModel _DMod, CDModGUI _DModGUI, Form _frmParent, string _strTitle, bool _bShowRnDSupport)
        {
            m_DMod = _DMod;
            m_DModGUI = _DModGUI;
            Text = string.IsNullOrEmpty(_strTitle) ? "FUN/INF" : _strTitle;
            ClientSize = new Size(800, 600);
            dgvFUNINF.Dock = DockStyle.Fill;
            dgvFUNINF.AllowUserToAddRows = false;
            dgvFUNINF.AllowUserToDeleteRows = false;
            dgvFUNINF.Columns.Add("colAddress", "Address");
            dgvFUNINF.Columns.Add("colDescription", P30DMEdt.ResourceManager.GetString("STR_Description"));
            dgvFUNINF.Columns.Add("colFUN", "FUN");
            dgvFUNINF.Columns.Add("colINF", "INF");
            dgvFUNINF.Columns[0].ReadOnly = true;
            dgvFUNINF.Columns[1].ReadOnly = true;
            m_bFilling = true;
            for (int i = 0; i < m_DMod.getAnzMP(); i++)
            {
                if (!_bShowRnDSupport && m_DMod.isMPHidden(i))
                {
                    continue;
                }
                int iRow = dgvFUNINF.Rows.Add(m_DMod.getMPAText(i), m_DMod.getFktGrpText(i, 1) + " " + m_DMod.getDescrText(i, 1),
                                              m_DMod.getFUNin(i), m_DMod.getINFin(i));
                dgvFUNINF.Rows[iRow].Tag = i;
            }
            m_bFilling = false;
            dgvFUNINF.CellValueChanged += dgvFUNINF_CellValueChanged;
            Controls.Add(dgvFUNINF);
        }

        private void dgvFUNINF_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (m_bFilling || e.RowIndex < 0 || e.ColumnIndex < 2)
            {
                return;
            }
            DataGridViewRow row = dgvFUNINF.Rows[e.RowIndex];
            int iRecNr = (int)row.Tag;
            int iValue;
            if (!int.TryParse(Convert.ToString(row.Cells[e.ColumnIndex].Value), out iValue) || iValue < 0 || iValue > 255)
            {
                m_bFilling = true;
                row.Cells[e.ColumnIndex].Value = (e.ColumnIndex == 2) ? m_DMod.getFUNin(iRecNr) : m_DMod.getINFin(iRecNr);
                m_bFilling = false;
                return;
            }
            m_DModGUI.setMPAccess(m_DMod.getMPAText(iRecNr), iRecNr);
            if (e.ColumnIndex == 2)
            {
                m_DMod.setFUNin(iRecNr, iValue);
                m_DModGUI.storeUsrDefItem(CDModGUI.enChangeItemType.ITP_UsrDefFUN, iValue);
            }
            else
            {
                m_DMod.setINFin(iRecNr, iValue);
                m_DModGUI.storeUsrDefItem(CDModGUI.enChangeItemType.ITP_UsrDefINF, iValue);
            }
            FORM_Main.bDModIsEdited = true;
        }
    }
}
