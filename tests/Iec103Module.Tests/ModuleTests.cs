using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using MindFusion.Diagramming;
using MindFusion.Diagramming.WinForms;
using PSLLib.Symbols;
using Studio.Data.Facade.FilesManagement;
using Studio.View.Library.Classes;
using Studio.View.Module.IEC103;
using Xunit;

namespace Iec103Module.Tests
{
    public class ModuleTests
    {
        [Fact]
        public void Install_AddsTheIec103NodeHelpersToTheGeneralModuleAndRegistersEditorsAndComparator()
        {
            TestEnvironment.Init();
            var general = new Studio.View.Module.General.ViewModule();
            var module = new IEC103ViewModule();
            ViewModulesCollection.Instance.Add(general);
            try
            {
                Assert.True(general.Install());
                int helpersBefore = general.NodeHelpers.Count;
                int comparatorsBefore = TestEnvironment.Files.Comparators.Count;

                Assert.True(module.Install());

                Assert.Equal(helpersBefore + 16, general.NodeHelpers.Count);
                IFilesManager files = TestEnvironment.Files;
                Assert.Contains(files.Editors.Cast<IFileEditor>(), e => e.Name == "Studio IEC103 S&R Editor");
                Assert.Contains(files.Editors.Cast<IFileEditor>(), e => e.Name == "Studio IEC103 Measurements Editor");
                Assert.Equal(comparatorsBefore + 1, files.Comparators.Count);
            }
            finally
            {
                ViewModulesCollection.Instance.Uninstall();
                if (module.Installed) module.Uninstall();
            }
        }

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

        [Fact]
        public void PslOutputSymbol_LinkedAgain_KeepsOneOutputPort()
        {
            var diagram = new Diagram();
            var output = new CPSLSymbol(diagram, false);
            output.Create();

            Assert.True(output.AddOutputPort(true));
            Assert.False(output.AddOutputPort(true));

            Assert.Equal(1, output.AnchorPattern.Points.OfType<CPSLPort>().Count(p => p.IsOutputPort));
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
