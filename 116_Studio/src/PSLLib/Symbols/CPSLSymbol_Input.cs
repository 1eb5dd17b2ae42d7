/*
 * Input symbol: a CPSLSymbol built with the true flag and typed IOSYMBOLID_INPUT.
 */
using MindFusion.Diagramming;
using PSLLib;

namespace PSLLib.Symbols
{
    public class CPSLSymbol_Input : CPSLSymbol
    {
        public CPSLSymbol_Input(Diagram diag)
            : base(diag, true)
        {
            m_type = IOSYMBOL.IOSYMBOLID_INPUT;
            this.Tag = this;
        }
    }
}
