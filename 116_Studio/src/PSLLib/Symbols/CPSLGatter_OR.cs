/*
 * Logic gate of OR type that sets its symbol id and gate type, then derives its caption from that
 * type.
 */
using MindFusion.Diagramming;
using System.Windows.Forms;
using MindFusion.Drawing;

namespace PSLLib.Symbols
{
    public class CPSLGatter_OR : CPSLGatter
    {
        public CPSLGatter_OR(MindFusion.Diagramming.Diagram diag) : base(diag)
        {
            m_type = IOSYMBOL.IOSYMBOLID_GATTER_OR;
            m_GatterType = GATE_TYPE.OR;
            Tag = this;
            UpdateCaption();
        }
    }
}
