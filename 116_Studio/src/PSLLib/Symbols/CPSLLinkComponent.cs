/*
 * CLinkDef holds a link's end nodes and anchor indices as plain data. CPSLLinkComponent is a
 * diagram link tagged with its own symbol type. After drawing, if the diagram's Tag is an IEC103
 * PSL document, it asks that document to update linking capabilities for both end nodes.
 * GetLinkPoints copies the link's interior bend points into a logic tree node.
 */
using System;
using System.Collections.Generic;
using MindFusion.Diagramming;
using System.Drawing;
using System.Windows.Forms;
using MindFusion.Drawing;
using Studio.View.Module.IEC103.Documents;

namespace PSLLib.Symbols
{
    public class CLinkDef
    {
        public DiagramNode Origin;
        public DiagramNode Destination;
        public int OriginAnchor;
        public int DestinationAnchor;
    }

    public class CPSLLinkComponent : DiagramLink
    {
        protected IOSYMBOL m_type;
        private Diagram mDiagram;

        public CPSLLinkComponent(Diagram diag) : base(diag)
        {
            m_type = IOSYMBOL.IOSYMBOLID_LINK;
            mDiagram = diag;
            Tag = this;
        }

        public CPSLLinkComponent(DiagramLink baseLink)
            : base(baseLink, baseLink.Origin, baseLink.Destination)
        {
            m_type = IOSYMBOL.IOSYMBOLID_LINK;
            // The owning diagram is taken from the copied link's parent, so the IEC103 check in
            // Draw behaves as it does for links built with a diagram.
            mDiagram = baseLink.Parent;
            Tag = this;
        }

        public override void Draw(MindFusion.Drawing.IGraphics graphics, MindFusion.Diagramming.RenderOptions options)
        {
            base.Draw(graphics, options);

            if (mDiagram.Tag is IEC103PSLDocument document)
                document.UpdateLinkingCapabilities(new[] { Origin, Destination });
        }

        [CLSCompliant(false)]
        public int GetLinkPoints(CPSLLogicTree.PSLNODE pNode)
        {
            if (pNode == null)
                return 0;
            // The first and last control points are the link ends and are skipped. With fewer than
            // three points, pConnect stays null and 0 is returned; for example, 5 points copy
            // indices 1 to 3 and return 3.
            pNode.pConnect = null;

            int count = ControlPoints.Count;
            if (count < 3)
                return 0;

            pNode.pConnect = new List<PointF>();
            for (int i = 0; i < count - 2; i++)
            {
                pNode.pConnect.Add(ControlPoints[i + 1]);
            }
            return (count - 2);
        }
    }
}
