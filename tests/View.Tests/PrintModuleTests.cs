using System.Drawing.Printing;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.View.Library;
using WinFormsUI.Docking;
using Xunit;

namespace View.Tests
{
    public class PrintModuleTests
    {
        /// <summary>A document that prints through its own dialogs (no PrintDocument).</summary>
        private class CustomPrintedDocument : DockContent, IPrintable
        {
            public int Printed, Previewed, PageSetups;

            public bool DataSelected { get { return false; } }
            public PrintDocument PrintDocument { get { return null; } }
            public bool CustomPrintEnable { get { return true; } }
            public void ShowCustomPrintDialog() { Printed++; }
            public void ShowCustomPrintPreviewDialog() { Previewed++; }
            public void ShowCustomPageSetupDialog() { PageSetups++; }
        }

        [Fact]
        public void PrintModule_PrintsPreviewsAndSetsUpTheActivePrintableDocument()
        {
            TestEnvironment.Init();
            using (Form main = new Form())
            {
                DockPanel dockPanel = new DockPanel { Dock = DockStyle.Fill };
                MenuStrip menu = new MenuStrip();
                menu.Items.Add(new ToolStripSeparator { Name = "mPrintOptionsTSS" });
                main.Controls.Add(dockPanel);
                main.Controls.Add(menu);
                main.Show();
                Studio.View.Module.Print.ViewModule module = new Studio.View.Module.Print.ViewModule();
                TestEnvironment.Sites.RegisterSite(KnownExtensionSites.DockPanel, dockPanel);
                TestEnvironment.Sites.RegisterSite(KnownExtensionSites.MainMenuStrip, menu);
                try
                {
                    Assert.True(module.Install());
                    ToolStripItem print = menu.Items["mPrintTSB"];
                    ToolStripItem preview = menu.Items["mPrintPreviewTSB"];
                    ToolStripItem setup = menu.Items["mPageSetupTSB"];

                    CustomPrintedDocument printable = new CustomPrintedDocument();
                    DockContent other = new DockContent();
                    printable.Show(dockPanel, DockState.Document);
                    Assert.True(print.Enabled && preview.Enabled && setup.Enabled);

                    other.Show(dockPanel, DockState.Document);
                    Assert.False(print.Enabled || preview.Enabled || setup.Enabled);

                    printable.Activate();
                    print.PerformClick();
                    preview.PerformClick();
                    setup.PerformClick();
                    Assert.Equal(1, printable.Printed);
                    Assert.Equal(1, printable.Previewed);
                    Assert.Equal(1, printable.PageSetups);

                    // a document that is not printable gets nothing
                    other.Activate();
                    CommandManager.GetCommand("DocumentPrint").Execute();
                    Assert.Equal(1, printable.Printed);
                }
                finally
                {
                    module.Uninstall();
                    TestEnvironment.Sites.UnregisterSite(KnownExtensionSites.DockPanel);
                    TestEnvironment.Sites.UnregisterSite(KnownExtensionSites.MainMenuStrip);
                }
            }
        }
    }
}
