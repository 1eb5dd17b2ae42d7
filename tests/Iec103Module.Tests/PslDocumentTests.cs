using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using MindFusion.Diagramming;
using MindFusion.Diagramming.WinForms;
using PSLLib.Symbols;
using Studio.Data.Facade.Workers;
using Studio.View.Module.Document;
using Studio.View.Module.Document.PSLDocumentToolbars;
using Studio.View.Module.IEC103.Documents;
using Xunit;

namespace Iec103Module.Tests
{
    /// <summary>
    /// The IEC 103 PSL (logic) view as the settings document makes it: its diagram loaded from the
    /// records the PSL import delivers and again from its saved stream, a text field inserted from the
    /// toolbar and edited, a link deleted.
    /// </summary>
    public class PslDocumentTests
    {
        private const char Field = '\x1D';

        /// <summary>
        /// The logic view a new IEC 103 settings document's presenter made for it.
        /// </summary>
        private static IEC103PSLDocument PslOf(IEC103SettingsDocument settings)
        {
            var presenter = (SettingsDocumentPresenter)typeof(SettingsDocument).GetProperty("Presenter", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(settings);
            return Assert.IsType<IEC103PSLDocument>(presenter.GetPSLDocument());
        }

        private static T Get<T>(object target, string field)
        {
            return (T)typeof(PSLDocument).GetField(field, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(target);
        }

        private static void Raise(Control control, string method, object args)
        {
            control.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { args.GetType() }, null)
                .Invoke(control, new[] { args });
        }

        /// <summary>
        /// What a mouse click on a toolbar button does: the strip's ItemClicked, then the button's own
        /// Click (which toggles a CheckOnClick button).
        /// </summary>
        private static void ClickButton(ToolStrip toolbar, PSLDocumentToolbar.ToolbarActions action)
        {
            var button = toolbar.Items.OfType<ToolStripButton>().Single(b => Equals(b.Tag, action));
            Raise(toolbar, "OnItemClicked", new ToolStripItemClickedEventArgs(button));
            typeof(ToolStripItem).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(button, new object[] { System.EventArgs.Empty });
        }

        private static MouseEventArgs LeftButton(PointF point, int clicks = 1)
        {
            return new MouseEventArgs(MouseButtons.Left, clicks, (int)point.X, (int)point.Y, 0);
        }

        private static string Record(params string[] fields)
        {
            return string.Join(Field.ToString(), fields);
        }

        [Fact]
        public void ImportedRecords_LoadAsTextGateAndSymbolWithTheirLink()
        {
            TestEnvironment.Init();
            using (var settings = new IEC103SettingsDocument())
            {
                var psl = PslOf(settings);
                var worker = new ImportPSLWorker(null);
                worker.Callback(Record("type=1", "id=1", "x=10", "y=10", "txt=Trip logic"));
                worker.Callback(Record("type=100", "id=2", "x=40", "y=60", "inputs=2", "txt=&"));
                worker.Callback(Record("type=104", "id=3", "x=200", "y=60", "txt=Trip"));
                worker.Callback(Record("link=2;0;3;0"));

                psl.CreateDiagram(worker.GetSymbols());

                var diagram = Get<Diagram>(psl, "mDiagram");
                Assert.Same(diagram, Get<DiagramView>(psl, "mView").Diagram);
                Assert.Equal("Trip logic", Assert.Single(diagram.Nodes.OfType<CPSLTextComponent>()).Text);
                var gate = Assert.Single(diagram.Nodes.OfType<CPSLGatter_AND>());
                var symbol = Assert.Single(diagram.Nodes.OfType<CPSLSymbol>());
                var link = Assert.IsType<CPSLLinkComponent>(Assert.Single(diagram.Links));
                Assert.Same(gate, link.Origin);
                Assert.Same(symbol, link.Destination);
                Assert.Equal(gate.GetAnchorPosition(0), link.ControlPoints.First());
                Assert.Equal(symbol.GetAnchorPosition(0), link.ControlPoints.Last());
            }
        }

        [Fact]
        public void SavedDiagramStream_LoadsBackWithItsSymbolsAddressAndLink()
        {
            TestEnvironment.Init();
            using (var source = new IEC103SettingsDocument())
            using (var target = new IEC103SettingsDocument())
            {
                var worker = new ImportPSLWorker(null);
                worker.Callback(Record("type=100", "id=1", "x=40", "y=60", "inputs=2", "txt=&"));
                worker.Callback(Record("type=104", "id=2", "x=200", "y=60", "txt=Trip", "address=005.012"));
                worker.Callback(Record("link=1;0;2;0"));
                var psl = PslOf(source);
                psl.CreateDiagram(worker.GetSymbols());
                var stream = new MemoryStream();
                Get<DiagramView>(psl, "mView").SaveToStream(stream, true);

                Get<DiagramView>(PslOf(target), "mView").LoadFromStream(new MemoryStream(stream.ToArray()));

                var diagram = Get<Diagram>(PslOf(target), "mDiagram");
                var symbol = Assert.Single(diagram.Nodes.OfType<CPSLSymbol>());
                Assert.Equal("Trip", symbol.GetText());
                Assert.Equal("005.012", symbol.GetAddress());
                var link = Assert.IsType<CPSLLinkComponent>(Assert.Single(diagram.Links));
                Assert.IsType<CPSLGatter_AND>(link.Origin);
                Assert.Same(symbol, link.Destination);
            }
        }

        [Fact]
        public void TextFieldButton_InsertsATextWhereTheDiagramIsClicked_DoubleClickEditsIt()
        {
            TestEnvironment.Init();
            using (var settings = new IEC103SettingsDocument())
            {
                var psl = PslOf(settings);
                var diagram = Get<Diagram>(psl, "mDiagram");
                var view = Get<DiagramView>(psl, "mView");

                ClickButton(Get<PSLDocumentToolbar>(psl, "mToolbar"), PSLDocumentToolbar.ToolbarActions.PasteTextField);
                Raise(view, "OnMouseClick", LeftButton(new PointF(150, 80)));

                var text = Assert.IsType<CPSLTextComponent>(Assert.Single(diagram.Nodes));
                Assert.Equal("Text", text.Text);
                Assert.Equal(new PointF(150, 80), text.Bounds.Location);

                int ticks = 0;
                using (var timer = new Timer { Interval = 50 })
                {
                    timer.Tick += (s, e) =>
                    {
                        var dialog = Application.OpenForms.OfType<Studio.View.Module.Document.Dialogs.DialogString>().FirstOrDefault();
                        if (dialog != null)
                        {
                            timer.Stop();
                            AllControls(dialog).OfType<TextBox>().Single().Text = "Breaker fail";
                            dialog.DialogResult = DialogResult.OK;
                        }
                        else if (++ticks > 100)
                        {
                            timer.Stop();
                            foreach (var form in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                                form.DialogResult = DialogResult.Cancel;
                        }
                    };
                    timer.Start();
                    Raise(view, "OnMouseDoubleClick", LeftButton(new PointF(155, 85), 2));
                }

                Assert.Equal("Breaker fail", text.Text);
            }
        }

        [Fact]
        public void DeletingALinkWithTheDeleteKey_ReleasesTheSymbolFromItsCluster()
        {
            TestEnvironment.Init();
            using (var settings = new IEC103SettingsDocument())
            {
                var psl = PslOf(settings);
                var worker = new ImportPSLWorker(null);
                worker.Callback(Record("type=100", "id=1", "x=40", "y=60", "inputs=2"));
                worker.Callback(Record("type=104", "id=2", "x=200", "y=60", "status=3"));
                worker.Callback(Record("link=1;0;2;0"));
                psl.CreateDiagram(worker.GetSymbols());
                var diagram = Get<Diagram>(psl, "mDiagram");
                var view = Get<DiagramView>(psl, "mView");
                var symbol = diagram.Nodes.OfType<CPSLSymbol>().Single();
                var link = diagram.Links.Single();
                Assert.True(symbol.GetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER));

                var points = link.ControlPoints;
                Raise(view, "OnMouseDown", LeftButton(new PointF((points[0].X + points[1].X) / 2, points[0].Y)));
                Raise(view, "OnKeyDown", new KeyEventArgs(Keys.Delete));

                Assert.Empty(diagram.Links);
                Assert.False(symbol.GetStatus(SYMSTATUS.SYMSTATUS_INCLUSTER));
                Assert.True(symbol.AllowIncomingLinks);
            }
        }

        private static System.Collections.Generic.IEnumerable<Control> AllControls(Control parent)
        {
            foreach (Control child in parent.Controls)
            {
                yield return child;
                foreach (var grandChild in AllControls(child))
                    yield return grandChild;
            }
        }
    }
}
