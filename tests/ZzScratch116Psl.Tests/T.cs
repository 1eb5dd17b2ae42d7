using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MindFusion.Diagramming;
using MindFusion.Diagramming.WinForms;
using PSLLib.Symbols;
using Xunit;

namespace Iec103Module.Tests
{
    public class ModuleTests
    {
        [Fact]
        public void PslDiagram_InputLinkedToAGateIsDrawnOnTheView()
        {
            using (var form = new Form { ClientSize = new Size(500, 200) })
            {
                var view = new DiagramView { Dock = DockStyle.Fill };
                form.Controls.Add(view);
                Diagram diagram = view.Diagram;

                var input = new CPSLSymbol(diagram, true);
                input.Create();
                input.Move(20, 40);
                diagram.Nodes.Add(input);

                var gate = new CPSLGatter_AND(diagram);
                gate.Create(2);
                gate.Move(300, 40);
                diagram.Nodes.Add(gate);

                var link = new CPSLLinkComponent(diagram) { Origin = input, OriginAnchor = 0, Destination = gate, DestinationAnchor = 1 };
                diagram.Links.Add(link);
                link.Route();

                form.Show();
                using (var bitmap = new Bitmap(view.Width, view.Height))
                {
                    view.DrawToBitmap(bitmap, new Rectangle(0, 0, view.Width, view.Height));
                    Rectangle gateBounds = Rectangle.Round(gate.Bounds);
                    Assert.True(HasDarkPixel(bitmap, gateBounds), "the AND gate is drawn");
                    PointF start = link.ControlPoints[0];
                    PointF end = link.ControlPoints[link.ControlPoints.Count - 1];
                    int middle = (int)((start.X + end.X) / 2);
                    int top = (int)Math.Min(start.Y, end.Y) - 1;
                    Assert.True(middle > input.Bounds.Right && middle < gate.Bounds.Left);
                    Assert.True(HasDarkPixel(bitmap, new Rectangle(middle - 1, top, 3, (int)Math.Abs(start.Y - end.Y) + 3)), "the link between them is drawn");
                    Assert.False(HasDarkPixel(bitmap, new Rectangle(gateBounds.Right + 40, gateBounds.Bottom + 40, 20, 20)), "nothing is drawn away from the nodes");
                }
                form.Close();
            }
        }

        private static bool HasDarkPixel(Bitmap bitmap, Rectangle area)
        {
            area.Intersect(new Rectangle(0, 0, bitmap.Width, bitmap.Height));
            for (int x = area.Left; x < area.Right; x++)
                for (int y = area.Top; y < area.Bottom; y++)
                    if (bitmap.GetPixel(x, y).GetBrightness() < 0.3f)
                        return true;
            return false;
        }
    }
}
