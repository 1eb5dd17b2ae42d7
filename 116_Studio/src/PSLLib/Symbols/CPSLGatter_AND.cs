/*
 * Logic gate of AND type that sets its symbol id and gate type, then derives its caption from that
 * type.
 */
using MindFusion.Diagramming;
using System.Windows.Forms;
using MindFusion.Drawing;

namespace PSLLib.Symbols
{
    public class CPSLGatter_AND : CPSLGatter
    {
        public CPSLGatter_AND(MindFusion.Diagramming.Diagram diag) : base(diag)
        {
            m_type = IOSYMBOL.IOSYMBOLID_GATTER_AND;
            m_GatterType = GATE_TYPE.AND;
            Tag = this;
            UpdateCaption();
        }
    }
}
