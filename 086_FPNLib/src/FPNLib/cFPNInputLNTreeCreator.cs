/*
 * Builds input LN trees the way the base creator does, except that each generated LD node is also
 * passed through AddLDAttribute together with its source element.
 */
using System.Drawing;
using System.Xml.Linq;
using DrawingColor = System.Drawing.Color;
using CommonsLib.Common;

namespace FPNLib
{
    internal class cFPNInputLNTreeCreator : cFPNLNTreeCreator
    {
        protected override FPNDataTypes.cFPNMapNode GenerateLDNode(XElement elem)
        {
            var iedNode = base.GenerateLDNode(elem);
            return AddLDAttribute(iedNode, elem);
        }
    }
}
