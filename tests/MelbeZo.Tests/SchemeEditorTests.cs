using System;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using MelbeZo.Globals;
using Syncfusion.Windows.Forms.Diagram;
using Syncfusion.Windows.Forms.Diagram.Controls;
using Syncfusion.Windows.Forms.Diagram.MelbeZo;
using Syncfusion.Windows.Forms.Diagram.ToolBox;
using Xunit;

namespace MelbeZo.Tests
{
    /// <summary>The scheme editor's jobs on a design form, under Xvfb; the property dialogs are answered with their default.</summary>
    public class SchemeEditorTests : IDisposable
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), "mz" + Guid.NewGuid().ToString("N"));
        private Timer answerDialogs;
        private bool pickLastChoice;
        private readonly System.Collections.Generic.List<string> messages = new System.Collections.Generic.List<string>();

        // a modal dialog nobody answers would block the whole run: end it instead
        private readonly System.Threading.Timer watchdog =
            new System.Threading.Timer(_ => Environment.FailFast("scheme editor test blocked (modal dialog?)"), null, 120000, System.Threading.Timeout.Infinite);

        public SchemeEditorTests()
        {
            Directory.CreateDirectory(dir);
            MSG.ChangeLanguage();
            STR.ChangeLanguage();
            PREFIX.ChangeLanguage();
            BMP.InitBitmapCollection();
        }

        /// <summary>A property dialog opened by a drop is accepted with what it offers first, a message box is noted and closed; the timer runs on the test's own UI thread.</summary>
        private void AnswerDialogs()
        {
            if (answerDialogs != null)
            {
                return;
            }
            answerDialogs = new Timer { Interval = 50 };
            answerDialogs.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms)
                {
                    if (f.Modal && f.AcceptButton is Button)
                    {
                        if (f.GetType().Name == "MessageBoxForm")
                        {
                            messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(f));
                        }
                        foreach (Control c in AllControls(f))
                        {
                            ComboBox cbo = c as ComboBox;
                            if (pickLastChoice && cbo != null && cbo.Items.Count > 0)
                            {
                                cbo.SelectedIndex = cbo.Items.Count - 1;
                            }
                        }
                        ((Button)f.AcceptButton).PerformClick();
                        return;
                    }
                }
            };
            answerDialogs.Start();
        }

        private static System.Collections.Generic.IEnumerable<Control> AllControls(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control inner in AllControls(c))
                {
                    yield return inner;
                }
            }
        }

        public void Dispose()
        {
            watchdog.Dispose();
            answerDialogs?.Dispose();
            Directory.Delete(dir, true);
        }

        private DesignForm NewScheme()
        {
            AnswerDialogs();
            DesignForm form = new DesignForm();
            form.DefineSchemeEditorConstraints(teP746Mode.One_Box_Mode, teIED.P746_1K_IED);
            form.Show();
            return form;
        }

        private static PaletteGroupView Palette(int index)
        {
            PaletteGroupBar toolBox = new PaletteGroupBar();
            new TB().LoadToolBoxSymbols(toolBox);
            return (PaletteGroupView)toolBox.GroupBarItems[index].Client;
        }

        /// <summary>Drops a toolbox symbol on the scheme at a model point, as a drag from the palette does.</summary>
        private static void Drop(DesignForm form, PaletteGroupView palette, int item, Point at)
        {
            Point screen = form.Scheme.PointToScreen(at);
            DataObject data = new DataObject(typeof(PaletteDragData).FullName, palette.GetDragData(item));
            DragEventArgs args = new DragEventArgs(data, 0, screen.X, screen.Y, DragDropEffects.Copy, DragDropEffects.Copy);
            typeof(Control).GetMethod("OnDragDrop", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form.Scheme, new object[] { args });
        }

        private static int Count(Diagram scheme, Diagram_Wrapper.teNodeType type)
        {
            int n = 0;
            foreach (Node node in scheme.Model.Nodes)
            {
                if (Diagram_Wrapper.DW.GetNodeType(node) == type)
                {
                    n++;
                }
            }
            return n;
        }

        [Fact]
        public void BusbarAndFeederFromToolboxGetTheirNumbers_UndoRedoSaveReopen()
        {
            DesignForm form = NewScheme();
            Drop(form, Palette(0), 0, new Point(120, 120));
            Drop(form, Palette(2), 0, new Point(120, 300));

            Group busbar = null;
            foreach (Node node in form.Scheme.Model.Nodes)
            {
                if (Diagram_Wrapper.DW.GetNodeType(node) == Diagram_Wrapper.teNodeType.BusbarLeftNodeType)
                {
                    busbar = (Group)node;
                }
            }
            Assert.NotNull(busbar);
            TextNode label;
            Assert.True(Diagram_Wrapper.DW.GetBbNameNode(busbar, out label));
            Assert.Equal(PREFIX.BUSBAR_NODE_TEXT + "1", label.Text);
            Assert.Equal(1, Count(form.Scheme, Diagram_Wrapper.teNodeType.FdrGrpNodeType));

            form.Scheme.Model.HistoryManager.Undo();
            Assert.Equal(0, Count(form.Scheme, Diagram_Wrapper.teNodeType.FdrGrpNodeType));
            form.Scheme.Model.HistoryManager.Redo();
            Assert.Equal(1, Count(form.Scheme, Diagram_Wrapper.teNodeType.FdrGrpNodeType));

            string file = Path.Combine(dir, "a.scheme");
            form.SaveAsFile(file);
            DesignForm reopened = NewScheme();
            Assert.True(reopened.OpenFile(file));
            Assert.Equal(form.Scheme.Model.Nodes.Count, reopened.Scheme.Model.Nodes.Count);
            Assert.Equal(1, Count(reopened.Scheme, Diagram_Wrapper.teNodeType.BusbarLeftNodeType));
            Assert.Equal(1, Count(reopened.Scheme, Diagram_Wrapper.teNodeType.FdrGrpNodeType));
            Assert.False(reopened.Scheme.Model.Modified);
        }

        [Fact]
        public void FeederPropertiesEditedFromTheContextMenu()
        {
            DesignForm form = NewScheme();
            Drop(form, Palette(0), 0, new Point(120, 120));
            Drop(form, Palette(2), 0, new Point(120, 300));
            Node feeder = null;
            foreach (Node node in form.Scheme.Model.Nodes)
            {
                if (Diagram_Wrapper.DW.GetNodeType(node) == Diagram_Wrapper.teNodeType.FdrGrpNodeType)
                {
                    feeder = node;
                }
            }
            Assert.Equal(1, Convert.ToInt32(feeder.Tag));

            pickLastChoice = true;
            form.Scheme.View.SelectionList.Clear();
            form.Scheme.View.SelectionList.Add(feeder);
            typeof(DesignForm).GetMethod("cxtItmEditProperties_Click", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { null, EventArgs.Empty });

            // the last free feeder of a one-box P746 1K is 6
            Assert.Equal(6, Convert.ToInt32(feeder.Tag));
            form.Scheme.Model.HistoryManager.Undo();
            Assert.Equal(1, Convert.ToInt32(feeder.Tag));
        }

        [Fact]
        public void LabelsEditedFromTheContextMenuAndUndone()
        {
            DesignForm form = NewScheme();
            Drop(form, Palette(0), 0, new Point(120, 120));
            Drop(form, Palette(2), 0, new Point(120, 300));
            Group feeder = null;
            foreach (Node node in form.Scheme.Model.Nodes)
            {
                if (Diagram_Wrapper.DW.GetNodeType(node) == Diagram_Wrapper.teNodeType.FdrGrpNodeType)
                {
                    feeder = (Group)node;
                }
            }
            TextNode name = null;
            for (int i = 0; i < feeder.ChildCount; i++)
            {
                if (feeder.GetChild(i).Name.StartsWith("FeederName"))
                {
                    name = (TextNode)feeder.GetChild(i);
                }
            }
            string before = name.Text;

            // the labels dialog has no accept button: each shown label gets an "x" and OK is pressed
            Timer typeLabels = new Timer { Interval = 50 };
            typeLabels.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms)
                {
                    if (f is MelbeZo.Scheme_Editor.EditLabelsDialog)
                    {
                        foreach (Control c in AllControls(f))
                        {
                            if (c is TextBox && c.Visible)
                            {
                                c.Text += "x";
                            }
                        }
                        ((Button)typeof(MelbeZo.Scheme_Editor.EditLabelsDialog).GetField("btnOk", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(f)).PerformClick();
                        return;
                    }
                }
            };
            typeLabels.Start();
            form.Scheme.View.SelectionList.Clear();
            form.Scheme.View.SelectionList.Add(feeder);
            typeof(DesignForm).GetMethod("cxtItmEditLabels_Click", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(form, new object[] { null, EventArgs.Empty });
            typeLabels.Dispose();

            Assert.Equal(before + "x", name.Text);
            form.Scheme.Model.HistoryManager.Undo();
            Assert.Equal(before, name.Text);
        }

        [Fact]
        public void NewSchemeFromTheFileMenuHoldsTheChosenMode()
        {
            MelbeZo.Communication_Settings.Communication.InitCourierSettings();
            MelbeZo.Communication_Settings.Communication.InitCommunicationSettings();
            AnswerDialogs();
            MainForm main = new MainForm(new MelbeZo.Splash_Screen.SplashScreen());
            main.Show();
            Syncfusion.Windows.Forms.Tools.XPMenus.BarItem fileNew = (Syncfusion.Windows.Forms.Tools.XPMenus.BarItem)typeof(MainForm)
                .GetField("mnuFileNew", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main);
            fileNew.PerformClick();

            DesignForm scheme = (DesignForm)main.ActiveMdiChild;
            Assert.NotNull(scheme);
            Assert.Equal(1, Count(scheme.Scheme, Diagram_Wrapper.teNodeType.SchemeModeNode));
            main.Close();
        }

        [Fact]
        public void CtInfoTableOfTheLiveViewIsNoSchemeModeLabel()
        {
            // the live view adds one such table per feeder, named as InitFdrGrpCtInfoListControls does
            ControlNode ctInfo = new ControlNode(new ListView(), new RectangleF(0, 0, 100, 40)) { Name = "CTInfo1" };
            Assert.Equal(Diagram_Wrapper.teNodeType.CTInfoNode, Diagram_Wrapper.DW.GetNodeType(ctInfo));
        }

        /// <summary>
        /// Live view of a saved scheme: the device at 127.0.0.1 doesn't answer the Courier engine, so the
        /// program says so and stays in the live mode without polling.
        /// </summary>
        [Fact]
        public void LiveViewOfADeviceThatDoesNotAnswerShowsTheErrorAndDoesNotPoll()
        {
            MelbeZo.Communication_Settings.Communication.InitCourierSettings();
            MelbeZo.Communication_Settings.Communication.InitCommunicationSettings();
            MelbeZo.Communication_Settings.ActiveCommunicationSettings.gActiveCommType = MelbeZo.Communication_Settings.CommunicationType.ETHERNET;
            MelbeZo.Communication_Settings.CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr = "127.0.0.1";
            AnswerDialogs();
            MainForm main = new MainForm(new MelbeZo.Splash_Screen.SplashScreen());
            main.Show();
            Func<string, Syncfusion.Windows.Forms.Tools.XPMenus.BarItem> menu = name => (Syncfusion.Windows.Forms.Tools.XPMenus.BarItem)typeof(MainForm)
                .GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main);
            menu("mnuFileNew").PerformClick();
            DesignForm scheme = (DesignForm)main.ActiveMdiChild;
            Drop(scheme, Palette(0), 0, new Point(120, 120));
            Drop(scheme, Palette(2), 0, new Point(120, 300));
            scheme.SaveAsFile(Path.Combine(dir, "live.scheme"));

            menu("mnuModeSwitchBwSeAndDs").PerformClick();
            Assert.Equal("DynamicSynopticMode", typeof(MainForm).GetField("gActiveSchemeMode", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main).ToString());
            Assert.Empty(messages);
            menu("mnuDeviceConnectToP746").PerformClick();

            Assert.Equal(new[] { MSG.TCP_PORT_ERROR }, messages);
            Assert.False(MelbeZo.Communication_Settings.Communication.gP746PhaseAConnectionStatus);
            object poll = typeof(MainForm).GetField("gPollTmr", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(main);
            Assert.False(((Timer)poll.GetType().GetField("tmrPollTimer", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(poll)).Enabled);
            main.Close();
        }

        [Fact]
        public void SymbolOverlappingAnotherOrInTheMarginIsRefused()
        {
            DesignForm form = NewScheme();
            Drop(form, Palette(0), 0, new Point(120, 120));
            int count = form.Scheme.Model.Nodes.Count;

            Drop(form, Palette(0), 0, new Point(130, 125));
            Drop(form, Palette(0), 0, new Point(5, 5));

            Assert.Equal(count, form.Scheme.Model.Nodes.Count);
        }

        [Fact]
        public void RefusedFeederGroupDoesNotComeBackOnUndo()
        {
            // a feeder group needs a busbar: the drop is refused and the symbol removed
            DesignForm form = NewScheme();
            Drop(form, Palette(2), 0, new Point(120, 300));
            Assert.Equal(new[] { MSG.FDR_GRP_WITHOUT_BB_NOT_ALLOWED }, messages);

            form.Scheme.Model.HistoryManager.Undo();
            Assert.Equal(0, Count(form.Scheme, Diagram_Wrapper.teNodeType.FdrGrpNodeType));
        }

        [Fact]
        public void PrintPageDrawsTheScheme()
        {
            // no printer here: the page the preview would show is drawn on a bitmap
            DesignForm form = NewScheme();
            Drop(form, Palette(0), 0, new Point(120, 120));
            PrintDocument doc = form.Scheme.CreatePrintDocument();
            using (Bitmap page = new Bitmap(850, 1100))
            using (Graphics g = Graphics.FromImage(page))
            {
                g.Clear(Color.White);
                PrintPageEventArgs args = new PrintPageEventArgs(g, new System.Drawing.Rectangle(50, 50, 750, 1000), new System.Drawing.Rectangle(0, 0, 850, 1100), new PageSettings());
                typeof(PrintDocument).GetMethod("OnPrintPage", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(doc, new object[] { args });
                bool drawn = false;
                for (int x = 0; x < page.Width && !drawn; x += 2)
                {
                    for (int y = 0; y < page.Height && !drawn; y += 2)
                    {
                        drawn = page.GetPixel(x, y).ToArgb() != Color.White.ToArgb();
                    }
                }
                Assert.True(drawn);
                Assert.False(args.HasMorePages);
            }
        }
    }
}
