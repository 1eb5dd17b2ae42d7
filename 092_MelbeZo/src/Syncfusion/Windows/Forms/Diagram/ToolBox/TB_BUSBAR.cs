using System.Drawing;
using System.Drawing.Drawing2D;

namespace Syncfusion.Windows.Forms.Diagram.ToolBox
{
    /// <summary>
    /// class creates the busbar shape
    /// </summary>
    /// <remarks></remarks>
    public class TB_BUSBAR
    {
        /// <summary>
        /// The label box is 120x60, the same width as the busbar line. Its bottom edge meets the
        /// line at y = 60.
        /// </summary>
        private SizeF SIZE_BB_NAME_NODE = new SizeF(120, 60);
        /// <summary>
        /// function is used to create the busbar toolbox
        /// </summary>
        /// <param name="spBusbar">the symbol palette object representing the busbar toolbox</param>
        /// <remarks></remarks>
        public void CreateBusbarToolBox(SymbolPalette spBusbar)
        {
            // The palette gets the left busbar and the link in this order.
            spBusbar.AppendChild(CreateBbLeft());
            spBusbar.AppendChild(CreateBbLink());
        }
        private Group CreateBbLeft()
        {
            Group gnBusbar = new Group();
            gnBusbar.Name = "Busbar Left";
            CreateBusbarNode(gnBusbar, teBbType.BbLeft);
            return gnBusbar;
        }
        private Group CreateBbRight()
        {
            Group gnBusbar = new Group();
            gnBusbar.Name = "Busbar Right";
            CreateBusbarNode(gnBusbar, teBbType.BbRight);
            return gnBusbar;
        }
        /// <summary>
        /// Busbar connector link in Busbar toolbox
        /// </summary>
        private Line CreateBbLink()
        {
            // The link is a vertical line from (0,0) to (0,60).
            Line ln = new Line(new PointF(0, 0), new PointF(0, 60));
            ln.Name = "Busbar Link";
            ln.LineStyle.LineWidth = 2;
            // Only the head end can move, and only vertically. The link can be stretched up or
            // down but keeps its X.
            ln.HeadEndPoint.AllowMoveX = false;
            ln.HeadEndPoint.AllowMoveY = true;
            ln.TailEndPoint.AllowMoveX = false;
            ln.TailEndPoint.AllowMoveY = false;
            // The central port is turned off with a connection limit of 0, so nothing can attach
            // to the middle of the link.
            ln.CentralPort.ConnectionsLimit = 0;
            ln.EnableCentralPort = false;
            return ln;
        }
        /// <summary>
        /// function is used to create the busbar group object used in the ToolBox
        /// </summary>
        /// <param name="gnBusbar">the busbar group reference</param>
        /// <param name="eBbType">bus bar type either left or right</param>
        /// <remarks></remarks>
        private void CreateBusbarNode(Group gnBusbar, teBbType eBbType)
        {
            // The label is appended before the line. The loop below then locks both children.
            gnBusbar.AppendChild(CreateBbNameNode(eBbType));
            gnBusbar.AppendChild(CreateBbLineNode(eBbType));

            //Set the common properties for the busbar group
            gnBusbar.EditStyle.AllowChangeHeight = false;
            gnBusbar.EditStyle.AllowRotate = false;
            gnBusbar.EditStyle.HidePinPoint = true;
            gnBusbar.EditStyle.HideRotationHandle = true;
            gnBusbar.EnableCentralPort = false;
            gnBusbar.CentralPort.ConnectionsLimit = 0;
            gnBusbar.CanUngroup = false;

            //Set the child properties for the group.
            for (int i = 0; i < gnBusbar.ChildCount; i++)
            {
                // Children cannot move, be selected or be deleted, so the label stays in place
                // above the line.
                Node node = gnBusbar.GetChild(i);
                node.EditStyle.AllowChangeHeight = false;
                node.EditStyle.AllowMoveX = false;
                node.EditStyle.AllowMoveY = false;

                node.EditStyle.AllowDelete = false;
                node.EditStyle.AllowRotate = false;
                node.EditStyle.AllowSelect = false;
                node.EnableCentralPort = false;
                node.CentralPort.ConnectionsLimit = 0;

                node.EditStyle.HidePinPoint = true;
                node.EditStyle.HideRotationHandle = true;

                //if it is textnode, set ReadOnly to true
                if (node is TextNode)
                {
                    ((TextNode)node).ReadOnly = true;
                }
            }
        }
        /// <summary>
        /// funtion is used to cerate the line node representing the busbar in the busbar element
        /// </summary>
        /// <param name="eBbType">distinguishes the left busbar and the right busbar</param>
        /// <remarks></remarks>
        private Line CreateBbLineNode(teBbType eBbType)
        {
            // The line runs along y = 60, the bottom edge of the 120x60 label box.
            Line line = new Line(new PointF(0, 60), new PointF(120, 60));
            line.Name = "BBLine";
            line.LineStyle.LineWidth = 2;
            return line;
        }
        /// <summary>
        /// function is used to create the busbar text node representing the bus bar group name
        /// </summary>
        /// <param name="eBbType">this is used to distinguish the declaration of the left and the right busbars</param>
        /// <remarks></remarks>
        private TextNode CreateBbNameNode(teBbType eBbType)
        {
            RectangleF bounds = new RectangleF(new PointF(0, 0), SIZE_BB_NAME_NODE);
            TextNode text = new TextNode("", bounds);
            text.Name = "BBName";
            text.LineStyle.LineColor = Color.Transparent;
            // Bottom alignment puts the name just above the line.
            text.VerticalAlignment = StringAlignment.Far;
            // Only BbLeft aligns to the near side. Any other value aligns to the far side.
            if (eBbType == teBbType.BbLeft)
            {
                text.HorizontalAlignment = StringAlignment.Near;
            }
            else  //bus bar right
            {
                text.HorizontalAlignment = StringAlignment.Far;
            }
            text.FontStyle.Bold = true;
            text.FontStyle.Family = "Arial";
            text.FontStyle.Size = 7;

            return text;
        }

    }

}
