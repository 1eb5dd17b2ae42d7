/*
 * LED output symbol: a CPSLSymbol built with the false flag and typed IOSYMBOLID_LED, whose colour
 * rectangle uses the shared output brush.
 */
using MindFusion.Diagramming;
using PSLLib;
using System.Drawing;

namespace PSLLib.Symbols
{
    public class CPSLSymbol_LED : CPSLSymbol
    {
        //! ctor.
        public CPSLSymbol_LED(Diagram diag)
            : base(diag, false)
        {
            m_type = IOSYMBOL.IOSYMBOLID_LED;
            this.Tag = this;
        }

        //! Get brush for symbol color.
        protected override Brush GetColorRectangleBrush()
        {
            return Common.OutputBrush;
        }
    }
}
