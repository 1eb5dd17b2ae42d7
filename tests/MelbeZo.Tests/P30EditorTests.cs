using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CsDMod;
using P30DModEditor;
using Xunit;

namespace MelbeZo.Tests
{
    /// <summary>
    /// the P30 data-model editor: read a data-model file, edit, search, write it back, read it
    /// again, export the cyber-security report as PDF
    /// </summary>
    public class P30EditorTests : IDisposable
    {
        private readonly string m_strDir = Path.Combine(Path.GetTempPath(), "p30test_" + Guid.NewGuid().ToString("N"));

        // a modal message box left open by a failing step would block the run: end it instead
        private readonly System.Threading.Timer m_Watchdog =
            new System.Threading.Timer(_ => Environment.FailFast("P30 editor test blocked (modal dialog?)"), null, 120000, System.Threading.Timeout.Infinite);

        public P30EditorTests()
        {
            Directory.CreateDirectory(m_strDir);
        }

        public void Dispose()
        {
            m_Watchdog.Dispose();
            try { Directory.Delete(m_strDir, true); } catch { }
        }

        private static object call(object obj, string name, params object[] args)
        {
            return obj.GetType().GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(obj, args);
        }

        private static object field(object obj, string name)
        {
            return obj.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(obj);
        }

        [Fact]
        public void ReadEditSearchWriteReadAgainAndExportPdf()
        {
            string strFile = DModFileBuilder.Write(m_strDir, "gpx63002.660");

            CDModGUI gui = new CDModGUI();
            gui.setDModFile(strFile);
            gui.AllowFreeDModName();
            Assert.Equal(0, gui.openDModFile());
            dataModel dmod = gui.getDModLink();
            Assert.Equal(3, dmod.getAnzMP());

            using (FORM_EditDMod form = new FORM_EditDMod("DejaVu Sans", null))
            {
                form.createDModTree(gui);
                form.Show();
                Application.DoEvents();

                // search by a fragment of the reference description
                typeof(FORM_EditDMod).GetField("m_lastSearchType", BindingFlags.Instance | BindingFlags.NonPublic)
                    .SetValue(form, FORM_DlgSearchMPA.TenSearchType._enMPRefDescription);
                typeof(FORM_EditDMod).GetField("m_strLastSearch", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(form, "pickup");
                Assert.Equal(1, form.searchContinue());
                DataGridView dgv = (DataGridView)field(form, "dgvMPA");
                Assert.Equal("100.002", dgv.CurrentRow.Cells[1].Value);

                // edit the description and the analog value of the found parameter
                UCEditMPItem ucItem = (UCEditMPItem)field(form, "ucEditMPItem");
                ucItem.setUsrDefDescrpt("Ansprechwert neu");
                call(form, "applyItem");
                call(form, "closeAnalogValue", 12.5m, true);
                Assert.True(gui.IsMPedited(1));
            }

            string strSaved = Path.Combine(m_strDir, "gpx63002.661");
            Assert.Equal(0, gui.saveDModFile(strSaved));

            dataModel reread = new dataModel();
            Assert.Equal(0, reread.readDMod(strSaved, 1));
            Assert.Equal("Ansprechwert neu", reread.getDescrText(1, 1).Trim());
            Assert.Equal(125, reread.getValue(1));
            Assert.Equal("Pickup", reread.getDescrText(1, 0).Trim());
            Assert.Equal("Einschalten", reread.getAuswahlTabText(1, 1).Trim());

            // PDF report of the cyber-security assignments (all tables: the full development view)
            string strPdf = Path.Combine(m_strDir, "report.pdf");
            string strCurrentDir = Environment.CurrentDirectory;
            using (Form parent = new Form())
            {
                using (FORM_CyberSecurityAssignments cs = new FORM_CyberSecurityAssignments(reread, gui, parent, "DejaVu Sans", true, true))
                {
                    try
                    {
                        call(cs, "printAsPdfFileForCS", strPdf, reread);
                    }
                    catch (TargetInvocationException ex) when (ex.InnerException is System.ComponentModel.Win32Exception)
                    {
                        // no program here to open the PDF with
                    }
                }
            }
            byte[] pdf = File.ReadAllBytes(strPdf);
            Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(pdf, 0, 4));
        }

        private static System.Collections.Generic.IEnumerable<Control> allControls(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control inner in allControls(c)) yield return inner;
            }
        }

        /// <summary>Shows the editor and lets its message loop run until the model is loaded.</summary>
        private static CDModGUI showLoaded(FORM_Main main)
        {
            main.Show();
            CDModGUI gui = (CDModGUI)field(main, "m_DModGUI");
            for (int i = 0; i < 100 && !gui.IsDModLoaded; i++)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(50);
            }
            return gui;
        }

        private static void click(Form form, string text)
        {
            allControls(form).OfType<Button>().First(b => b.Text.Replace("&", "") == text).PerformClick();
        }

        [Fact]
        public void ApplyWritesTheValueSetInTheValueEditor()
        {
            CDModGUI gui = new CDModGUI();
            gui.setDModFile(DModFileBuilder.Write(m_strDir, "gpx63002.660"));
            gui.AllowFreeDModName();
            Assert.Equal(0, gui.openDModFile());

            using (FORM_EditDMod form = new FORM_EditDMod("DejaVu Sans", null))
            {
                form.createDModTree(gui);
                form.Show();
                Assert.True(form.selectParameter(1));
                Application.DoEvents();

                // Pickup: 25 in the New Value box, New Default, Apply
                UserControl ucValue = (UserControl)field(form, "ucAnalogValue");
                allControls(ucValue).OfType<NumericUpDown>().Single().Value = 25m;
                allControls(ucValue).OfType<Button>().Single().PerformClick();
                ((Button)field(form, "btnApply")).PerformClick();
            }
            // one decimal place: 25.0 is stored as 250
            Assert.Equal(250, gui.getDModLink().getValue(1));
        }

        // set as the grid's dirty-state handler does when the user edits a CS object cell
        private static readonly FieldInfo edit = typeof(FORM_CyberSecurityAssignments).GetField("m_bOnEditAssignChangeSymbol", BindingFlags.Instance | BindingFlags.NonPublic);

        [Fact]
        public void ResetRowIsWhatTheDialogSavesOnClose()
        {
            CDModGUI gui = new CDModGUI();
            gui.setDModFile(DModFileBuilder.Write(m_strDir, "gpx63002.660"));
            gui.AllowFreeDModName();
            Assert.Equal(0, gui.openDModFile());
            dataModel dmod = gui.getDModLink();
            var before = new[] { dmod.getCsMPAccessObject(0).AccessObject, dmod.getCsMPAccessObject(1).AccessObject, dmod.getCsMPAccessObject(2).AccessObject };

            using (Form parent = new Form())
            using (FORM_CyberSecurityAssignments cs = new FORM_CyberSecurityAssignments(dmod, gui, parent, "DejaVu Sans", true, true))
            {
                DataGridView dgv = (DataGridView)field(cs, "dgvCSAforParameters");
                int iCombo = ((DataGridViewColumn)field(cs, "cbcCspObjectMP")).Index;
                // the user picks another CS object in the first three rows, then resets the first
                // (reset all does this for each row), restores the selected second and picks the
                // third's own value again
                for (int i = 0; i < 3; i++)
                {
                    edit.SetValue(cs, true);
                    dgv.Rows[i].Cells[iCombo].Value = dmod.getCSObjectName((int)before[i] == 1 ? 2 : 1).Trim();
                }
                cs.resetCSAforParametersRow(dgv.Rows[0], 0);
                dgv.CurrentCell = dgv.Rows[1].Cells[iCombo];
                call(cs, "btnRestoreSelection_Click", null, EventArgs.Empty);
                edit.SetValue(cs, true);
                dgv.Rows[2].Cells[iCombo].Value = dmod.getCSObjectName((int)before[2]).Trim();
                call(cs, "saveParameterObjects");
            }
            Assert.Equal(before, new[] { dmod.getCsMPAccessObject(0).AccessObject, dmod.getCsMPAccessObject(1).AccessObject, dmod.getCsMPAccessObject(2).AccessObject });
        }

        [Fact]
        public void CsObjectChangedInTheTreeGridMarksItsOwnParameterRow()
        {
            CDModGUI gui = new CDModGUI();
            gui.setDModFile(DModFileBuilder.Write(m_strDir, "gpx63002.660"));
            gui.AllowFreeDModName();
            Assert.Equal(0, gui.openDModFile());
            gui.bDevelopmentSupport = true;
            dataModel dmod = gui.getDModLink();

            using (Form parent = new Form())
            using (FORM_CyberSecurityAssignments cs = new FORM_CyberSecurityAssignments(dmod, gui, parent, "DejaVu Sans", true, true))
            {
                // a menu node whose first parameter is record 2 shows it in the tree grid's first row
                DataGridView tree = (DataGridView)field(cs, "dgvMPAObjects");
                tree.Rows.Clear();
                tree.Rows.Add();
                cs.createAndAssignCellValues(dmod, 2, tree, 0);
                typeof(FORM_CyberSecurityAssignments).GetField("m_bOnEditAssignChangeSymbolMPTree", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(cs, true);
                tree.Rows[0].Cells[((DataGridViewColumn)field(cs, "cbcCspObjectMPTree")).Index].Value
                    = dmod.getCSObjectName((int)dmod.getCsMPAccessObject(2).AccessObject == 1 ? 2 : 1).Trim();

                Assert.Equal(new[] { "", "", "X" }, ((System.Collections.Generic.List<string>)field(cs, "m_lstCSObjParamChanged")).ToArray());
            }
        }

        [Fact]
        public void PrintDialogWithoutAFileNameOffersTheFallbackNameInTheFolder()
        {
            string strFolder = Path.Combine(m_strDir, "models.v2");
            foreach (string strName in new[] { null, "" })
            {
                using (FORM_PrintFile dlg = new FORM_PrintFile(strFolder, strFolder, strName, false, null))
                {
                    Assert.Equal(Path.Combine(strFolder, "*.xls"), ((TextBox)field(dlg, "tbPrintFile")).Text);
                }
            }
        }

        [System.Runtime.InteropServices.DllImport("__Internal")]
        private static extern int mono_runtime_set_main_args(int argc, string[] argv);

        [Fact]
        public void SaveAsAsksAboutUnstoredChangesInAMovedMessageBoxAndWritesTheFile()
        {
            string strFile = DModFileBuilder.Write(m_strDir, "gpx63002.660");
            string strSaved = Path.Combine(m_strDir, "gpx63002.661");
            string strQuestion = null;
            System.Drawing.Point boxAt = System.Drawing.Point.Empty, boxWanted = System.Drawing.Point.Empty;
            string[] hostArgs = Environment.GetCommandLineArgs();
            // the editor is started on the file, as "P30DModEditor.exe /DMod:<file>" does
            mono_runtime_set_main_args(2, new[] { typeof(FORM_Main).Assembly.Location, "/DMod:" + strFile });
            using (FORM_Main main = new FORM_Main())
            using (Timer timer = new Timer { Interval = 300 })
            {
                int ticks = 0;
                // the user answers as shown: accepts the guidelines, OK to the question, the new
                // name in the file dialog, Save in the disclaimer
                timer.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                    {
                        if (ticks++ < 2)
                            continue;
                        if (f is FormGuidelines)
                            click(f, "Accept");
                        else if (f is FORM_SavingDisclaimer)
                            click(f, "Save");
                        else if (f.GetType().FullName == "System.Windows.Forms.CommonDialog+DialogForm")
                        {
                            allControls(f).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = strSaved;
                            click(f, "Save");
                        }
                        else
                        {
                            // the editor moves its message boxes over the middle of its window
                            strQuestion = f.Text;
                            boxAt = f.Location;
                            boxWanted = new System.Drawing.Point(main.Location.X + (main.Width - 400) / 2, main.Location.Y + (main.Height - 150) / 2);
                            click(f, "OK");
                        }
                        ticks = 0;
                    }
                };
                timer.Start();
                try
                {
                    CDModGUI gui = showLoaded(main);
                    Assert.True(gui.IsDModLoaded);
                    // a pending item edit (and no other dialogue open): the save asks first, in a
                    // message box moved over the main window
                    FORM_Main.bDialogueToClose = false;
                    FORM_Main.iUnstoredChanges = 1;
                    call(main, "SaveGfile", true);
                }
                finally
                {
                    FORM_Main.iUnstoredChanges = 0;
                    mono_runtime_set_main_args(hostArgs.Length, hostArgs);
                }
            }
            Assert.Equal("P30 Data Model Editor", strQuestion);
            Assert.Equal(boxWanted, boxAt);
            dataModel saved = new dataModel();
            Assert.Equal(0, saved.readDMod(strSaved, 1));
            Assert.Equal(3, saved.getAnzMP());
        }

        [Fact]
        public void SaveOnAnExternalRequestWritesIntoTheRequestedFolder()
        {
            string strFile = DModFileBuilder.Write(m_strDir, "gpx63002.660");
            string strOut = Directory.CreateDirectory(Path.Combine(m_strDir, "out")).FullName;
            string[] hostArgs = Environment.GetCommandLineArgs();
            // "P30DModEditor.exe /DMod:<file> /outPath:<folder>": a caller asks for the model in its folder
            mono_runtime_set_main_args(3, new[] { typeof(FORM_Main).Assembly.Location, "/DMod:" + strFile, "/outPath:" + strOut });
            using (FORM_Main main = new FORM_Main())
            using (Timer timer = new Timer { Interval = 300 })
            {
                // the user accepts the guidelines, confirms the request (OK) and the disclaimer
                timer.Tick += (s, e) =>
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f.Modal && f.Visible).ToList())
                        click(f, f is FormGuidelines ? "Accept" : f is FORM_SavingDisclaimer ? "Save" : "OK");
                };
                timer.Start();
                try
                {
                    showLoaded(main);
                    FORM_Main.bDialogueToClose = false;
                    call(main, "SaveGfile", false);
                }
                finally
                {
                    mono_runtime_set_main_args(hostArgs.Length, hostArgs);
                }
            }
            Assert.Equal(0, new dataModel().readDMod(Directory.GetFiles(strOut).Single(), 1));
        }

        [Fact]
        public void ReadRefusesWrongChecksumAndNonStandardName()
        {
            string strFile = DModFileBuilder.Write(m_strDir, "gpx63002.660");
            byte[] bytes = File.ReadAllBytes(strFile);
            bytes[10] ^= 0x01;
            string strBroken = Path.Combine(m_strDir, "gpx63102.660");
            File.WriteAllBytes(strBroken, bytes);
            Assert.Equal(-2, new dataModel().readDMod(strBroken, 1));

            string strFreeName = Path.Combine(m_strDir, "model.bin");
            File.Copy(strFile, strFreeName);
            Assert.Equal(dataModel.CT.CSDMOD_ERR_NAME, new dataModel().readDMod(strFreeName, 1));
            dataModel free = new dataModel();
            free.AllowFreeDModName = true;
            Assert.Equal(0, free.readDMod(strFreeName, 1));
        }
    }
}
