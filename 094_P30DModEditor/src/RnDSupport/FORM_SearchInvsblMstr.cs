using System.Drawing;
using System.Windows.Forms;
using CsDMod;

namespace P30DModEditor.RnDSupport
{
    /// <summary>
    /// lists the parameters tagged invisible and the master parameters that hide them
    /// </summary>
    public class FORM_SearchInvsblMstr : Form
    {
        public FORM_SearchInvsblMstr(dataModel _DMod, Form _frmParent)
        {
            Text = "Invisible tagged parameters";
            ClientSize = new Size(640, 480);
            ListBox lbParameters = new ListBox();
            lbParameters.Dock = DockStyle.Fill;
            lbParameters.Font = new Font(FontFamily.GenericMonospace, 9);
            for (int i = 0; i < _DMod.getAnzMP(); i++)
            {
                if (_DMod.IsMPstaticInvisible(i) || _DMod.isMPHiddenByMaster(i))
                {
                    lbParameters.Items.Add(_DMod.getMPAGrpText(i, 0) + (_DMod.isMPHiddenByMaster(i) ? "  (master)" : ""));
                }
            }
            Controls.Add(lbParameters);
        }
    }
}
