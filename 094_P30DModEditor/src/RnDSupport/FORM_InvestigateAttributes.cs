using System.Drawing;
using System.Windows.Forms;
using CsDMod;

namespace P30DModEditor.RnDSupport
{
    /// <summary>
    /// shows the attributes of all parameters (type, read only, service info, hidden)
    /// </summary>
    public class FORM_InvestigateAttributes : Form
    {
        public FORM_InvestigateAttributes(dataModel _DMod, Form _frmParent)
        {
            Text = "Parameter attributes";
            ClientSize = new Size(800, 600);
            DataGridView dgv = new DataGridView();
            dgv.Dock = DockStyle.Fill;
            dgv.ReadOnly = true;
            dgv.AllowUserToAddRows = false;
            dgv.Columns.Add("colAddress", "Address");
            dgv.Columns.Add("colDescription", "Description");
            dgv.Columns.Add("colType", "Type");
            dgv.Columns.Add("colReadOnly", "Read only");
            dgv.Columns.Add("colService", "Service");
            dgv.Columns.Add("colHidden", "Hidden");
            for (int i = 0; i < _DMod.getAnzMP(); i++)
            {
                dgv.Rows.Add(_DMod.getMPAText(i), _DMod.getFktGrpText(i, 0) + " " + _DMod.getDescrText(i, 0), _DMod.getDPTypAsEnum(i),
                             _DMod.isMPReadOnly(i) || _DMod.isMPReadOnlyFPC(i), _DMod.isMPServiceInfo(i), _DMod.isMPHidden(i));
            }
            Controls.Add(dgv);
        }
    }
}
