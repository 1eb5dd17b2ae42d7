using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;
using Studio.Tools.CCT;
using Studio.Tools.CCT.Data;
using Studio.Tools.CCT.Data.FileOperations;
using Studio.Tools.CCT.View.GraphView;
using Xunit;
using ZedGraph;

namespace CurveTool.Tests
{
    public class CurveToolTests : IDisposable
    {
        private readonly string mFolder = Path.Combine(Path.GetTempPath(), "cct_" + Guid.NewGuid().ToString("N"));

        private readonly string mTemplatesKey = string.Format(@"SOFTWARE\{0}\User Programmable Curve Tool\Templates",
            Studio.Classes.ApplicationInfo.AssemblyCompany);

        /// <summary>
        /// The tool looks for its templates where its installer registers them (HKLM), so the test
        /// registers the templates shipped beside it there.
        /// </summary>
        public CurveToolTests()
        {
            Directory.CreateDirectory(mFolder);
            Registry.SetValue(Registry.LocalMachine.Name + "\\" + mTemplatesKey, "InstallDir",
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Templates"));
        }

        public void Dispose()
        {
            Registry.LocalMachine.DeleteSubKey(mTemplatesKey, false);
            Directory.Delete(mFolder, true);
        }

        /// <summary>
        /// Runs the body with a Forms timer on this thread that closes any modal box the body raises;
        /// a file dialog (Mono's own window) is answered with the file name and Save, as a user does.
        /// </summary>
        private static void WithBoxCloser(Action body, string saveAs = null)
        {
            using (var timer = new Timer { Interval = 200 })
            {
                timer.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    {
                        if (saveAs != null && f.GetType().FullName == "System.Windows.Forms.CommonDialog+DialogForm")
                        {
                            FindAll<ComboBox>(f).First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = saveAs;
                            FindAll<Button>(f).First(b => b.Text.Replace("&", "") == "Save").PerformClick();
                        }
                        else
                            f.Close();
                    }
                };
                timer.Start();
                body();
            }
        }

        private static CurveDocument NewDocument()
        {
            var adapter = new TemplateAdapter_MultiLang();
            var read = adapter.ReadTemplatesFromTemplateDirectory();
            Assert.Equal(TemplateAdapter_MultiLang.eErrors.Ok, read);
            return new CurveDocument(adapter);
        }

        private static Curve MakeFormulaCurve(CurveDocument document)
        {
            Formula formula = document.NewFormula();
            formula.Expression = "TMS * (K / ((Q^ALPHA) - 1) + C)";
            Assert.True(formula.Parse());
            formula.Constants["TMS"] = 1;
            formula.Constants["K"] = 0.14;
            formula.Constants["ALPHA"] = 0.02;
            formula.Constants["C"] = 0;

            Template template = document.TemplateAdapter.Templates.First(t => t.CurveDefinition.Points.Ranges.Count > 0);
            Assert.Equal(0, document.GenerateCurve(formula, template, "IEC SI"));

            return document.CurvesList.Last();
        }

        private void SaveAndReopen(CurveGraphForm graph, CurveDocument document, Curve curve, string name, eSaveMode mode)
        {
            curve.FileDir = mFolder;
            curve.FileName = name;
            Assert.True(graph.SaveCurve(curve, mode) == 0, "saving " + name);
            // the saved file stays locked while the curve is open, as closing the curve releases it
            curve.LockRelease();

            Curve reopened = document.NewCurve();
            reopened.FileDir = mFolder;
            reopened.FileName = name;
            int readResult = reopened.Read();
            reopened.LockRelease();
            Assert.True(readResult == 0, "reading " + name);
            Assert.Equal(curve.Points.Select(p => Math.Round(p.X, 6)), reopened.Points.Select(p => Math.Round(p.X, 6)));
            // a product file keeps times to the device's resolution (about a millisecond)
            Assert.Equal(curve.Points.Count, reopened.Points.Count);
            for (int i = 0; i < curve.Points.Count; i++)
                Assert.True(curve.Points[i].Y.Equals(reopened.Points[i].Y) || Math.Abs(curve.Points[i].Y - reopened.Points[i].Y) < 0.002,
                    name + ": " + curve.Points[i].Y + " read back as " + reopened.Points[i].Y);
        }

        [Fact]
        public void AFormulaMakesACurveOverItsTemplateRanges()
        {
            CurveDocument document = NewDocument();
            Assert.NotEmpty(document.TemplateAdapter.Templates);
            Curve curve = MakeFormulaCurve(document);
            Assert.Equal(Curve.CurveCreationMethod.ByFormula, curve.CreationMethod);
            Assert.True(curve.Points.Count > 1);
            CurvePoint point = curve.Points.First(p => p.X > 1.5);
            Assert.Equal(0.14 / (Math.Pow(point.X, 0.02) - 1), point.Y, 6);
        }

        [Fact]
        public void PointsMakeACurveThatIsPlottedAndCurvesAreSavedAndReopenedAsCsvAndCrvAndSavedAsDcc()
        {
            WithBoxCloser(() =>
            {
                CurveDocument document = NewDocument();
                using (var graph = new CurveGraphForm(document))
                {
                    graph.Show();
                    Curve curve = document.NewCurve();
                    foreach (var xy in new[] { Tuple.Create(1.1, 20.0), Tuple.Create(2.0, 10.0), Tuple.Create(5.0, 4.0), Tuple.Create(10.0, 3.0) })
                        curve.Points.Add(new CurvePoint(xy.Item1, xy.Item2, curve.Points.Count));
                    document.AddCurve(curve);
                    document.UpdateCurveShadowAndInterpolate(curve);
                    Application.DoEvents();

                    var zg = FindAll<ZedGraphControl>(graph).Single();
                    Assert.Contains(zg.GraphPane.CurveList, item => item.Points.Count == 4);

                    SaveAndReopen(graph, document, curve, "user.csv", eSaveMode.eAsUserCurve);

                    // a product curve (CRV) holds the values at its template's points: the formula curve
                    Curve product = MakeFormulaCurve(document);
                    SaveAndReopen(graph, document, product, "product.crv", eSaveMode.eAsProductCurve);

                    // a curve with no folder yet is saved through the Save As dialog
                    product.FileDir = "";
                    Assert.Equal(0, graph.SaveCurve(product, eSaveMode.eAsDccFile));
                    product.LockRelease();
                    Assert.True(new FileInfo(Path.Combine(mFolder, "device.dcc")).Length > 0);
                    graph.Hide();
                }
            }, Path.Combine(mFolder, "device.dcc"));
        }

        [Fact]
        public void AUserCsvWithFewerPointsThanItsCountIsRefused()
        {
            string path = Path.Combine(mFolder, "short.csv");
            File.WriteAllText(path, "APP: Courier\nTYPE: User Curve\nFORMAT: 1.0\nMODEL: \nVERSION: \nDOMAIN: 6\nSUBDOMAIN: 0\n" +
                "REFERENCE: short\nDESCRIPTION: d\n\n\x1A\n3\n1.1,20\n2,10\n");
            Curve curve = NewDocument().NewCurve();
            curve.FileDir = mFolder;
            curve.FileName = "short.csv";
            Assert.Equal(-20, curve.Read());
            curve.LockRelease();
        }

        [Fact]
        public void ASaveIntoAMissingFolderReturnsAnError()
        {
            Curve curve = NewDocument().NewCurve();
            curve.Points.Add(new CurvePoint(2.0, 10.0, 0));
            curve.FileDir = Path.Combine(mFolder, "missing");

            curve.FileName = "curve.dcc";
            curve.SaveStrategy = new SaveDccFile_Strategy();
            Assert.Equal(-2, curve.Save());

            curve.FileName = "curve.csv";
            curve.SaveStrategy = new SaveUserCSV_Strategy();
            Assert.Equal(-2, curve.Save());
        }

        [Fact]
        public void AProductCsvTakesATimeBelowHalfAMillisecondAndKeepsTheFileLocked()
        {
            Curve curve = NewDocument().NewCurve();
            curve.Points.Add(new CurvePoint(2.0, 0.0002, 0));
            curve.FileDir = mFolder;
            curve.FileName = "fast.csv";
            curve.SaveStrategy = new SaveProductCSV_Strategy();
            Assert.Equal(0, curve.Save());
            Assert.True(curve.LockRelease());
            Assert.Equal(uint.MaxValue.ToString(), File.ReadAllLines(Path.Combine(mFolder, "fast.csv")).Last());
        }

        [Fact]
        public void TheStartMakesTheMainWindowWithTheGraphAndItCloses()
        {
            WithBoxCloser(() =>
            {
                MainForm main = MainForm.Instance;
                main.Show();
                Application.DoEvents();
                Assert.Single(FindAll<ZedGraphControl>(main));
                main.Close();
                main.Dispose();
            });
        }

        [Fact]
        public void ATableTypedWithThePointerOnItsRowIsTakenWholeIntoTheNewCurve()
        {
            WithBoxCloser(() =>
            {
                var main = new MainForm();
                main.Show();
                MenuItem(main, "menuItem_File_New_InputTable").PerformClick();
                MenuItem(main, "menuItem_View_ShowCurveDetails").PerformClick();
                Application.DoEvents();

                // the pointer rests on the curve's row, as after choosing a menu item above it
                ListView list = FindAll<ListView>(main).Single();
                Rectangle row = list.Items[0].GetBounds(ItemBoundsPortion.Entire);
                Cursor.Position = list.PointToScreen(new Point(row.X + 60, row.Y + row.Height / 2));

                DataGridView table = FindAll<DataGridView>(main).Single();
                table.Rows.Add("1.5", "30");
                table.Rows.Add("3", "12");
                table.Rows.Add("8", "5");
                table.CurrentCell = table.Rows[2].Cells[1];
                table.BeginEdit(true);
                Button save = FindAll<Button>(main).Single(b => b.Text == "Save");
                save.PerformClick();

                // the Save button holds the focus, so the rows typed next reach the table
                Assert.True(save.Focused);
                Curve curve = (Curve)list.Items[0].Tag;
                Assert.Equal(new[] { 1.5, 3, 8 }, curve.Points.Select(p => p.X));
                Assert.Equal(new[] { 30.0, 12, 5 }, curve.Points.Select(p => p.Y));
                Assert.True(list.Items[0].Checked);
                main.Close();
                main.Dispose();
            });
        }

        private static ToolStripItem MenuItem(Control form, string name)
        {
            return FindAll<MenuStrip>(form).SelectMany(m => AllItems(m.Items)).Single(i => i.Name == name);
        }

        private static System.Collections.Generic.IEnumerable<ToolStripItem> AllItems(ToolStripItemCollection items)
        {
            return items.Cast<ToolStripItem>().SelectMany(i => new[] { i }.Concat(
                i is ToolStripMenuItem m ? AllItems(m.DropDownItems) : Enumerable.Empty<ToolStripItem>()));
        }

        private static System.Collections.Generic.IEnumerable<T> FindAll<T>(Control parent) where T : Control
        {
            foreach (Control c in parent.Controls)
            {
                if (c is T t) yield return t;
                foreach (T inner in FindAll<T>(c)) yield return inner;
            }
        }
    }
}
