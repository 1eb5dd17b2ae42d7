using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using FennoZa.S1.Studio.DiagnosticTool.Diagnostics;
using FennoZa.S1.Studio.DiagnosticTool.Information;
using Melrovex.Diagnostics;
using Microsoft.Win32;
using Xunit;

namespace Tools.Tests
{
    public class DiagnosticToolTests
    {
        [Fact]
        public void IssueListShowsTheUnregisteredPslServerRepairsItAndSavesTheFixReport()
        {
            string zip = Path.Combine(Tool.NewFolder(), "ReportFix.zip");
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Zallanex Electric\FennoZa S1 Studio"))
            {
                object previous = key.GetValue("Path");
                key.SetValue("Path", Tool.NewFolder());
                try
                {
                    using (IssueListForm form = new IssueListForm(new IssueFixWorker()))
                    {
                        form.Show();
                        DataGridView grid = Gui.Find<DataGridView>(form);
                        Assert.Equal(1, grid.Rows.Count);
                        Assert.Equal("PSL Editor COM Server", grid.Rows[0].Cells["problem"].Value);
                        Assert.Equal(IssueStatus.RepairNeed, grid.Rows[0].Cells["status"].Value);

                        Gui.Answer(Gui.SaveDialog(zip));
                        Gui.Find<Button>(form, b => b.Text == "Repair").PerformClick();
                    }
                }
                finally
                {
                    if (previous == null)
                        key.DeleteValue("Path");
                    else
                        key.SetValue("Path", previous);
                }
            }

            XmlDocument report = ReadReport(zip, "ReportFix.xml", "ReportFix.xsl");
            // There is no PSL editor here to register, so the repair ends in an error.
            Assert.Equal("PSL Editor COM Server", report.SelectSingleNode("/Report/Issue/IssueName").InnerText);
            Assert.Equal("Error", report.SelectSingleNode("/Report/Issue/CheckStatus").InnerText);
            Assert.StartsWith("Registration failed", report.SelectSingleNode("/Report/Issue/Message").InnerText);
        }

        [Fact]
        public void RepairReportsTheProgressOfEachRepairedIssue()
        {
            IssuesManager manager = new IssuesManager();
            manager.AddIssue(new FakeIssue(IssueStatus.RepairNeed));
            manager.AddIssue(new FakeIssue(IssueStatus.Correct));
            manager.AddIssue(new FakeIssue(IssueStatus.RepairNeed));
            var progress = new System.Collections.Generic.List<string>();
            manager.ProgressChanged += (sender, e) => progress.Add(e.Value + "/" + e.Max);

            manager.Repair();

            Assert.Equal(new[] { "1/2", "1/2", "2/2" }, progress);
        }

        private sealed class FakeIssue : AbstractFixableIssue
        {
            public FakeIssue(IssueStatus status) : base("Fake", "Fake issue") { Status = status; }
            public override bool Detect() { return Status == IssueStatus.RepairNeed; }
            public override bool Fix() { Status = IssueStatus.Fixed; return true; }
        }

        [Fact]
        public void InquiryCollectsTheAnswersAndTheSystemInformationIntoItsReport()
        {
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            string zip = Path.Combine(Tool.NewFolder(), "Report.zip");
            // The installed program's system database template, which the storage collector opens.
            string install = Tool.NewFolder();
            string template = Path.Combine(install, "Studio", "Database", "empty.mdb");
            Directory.CreateDirectory(Path.GetDirectoryName(template));
            File.Copy(Path.Combine("Database", "empty.mdb"), template);
            using var installed = new InstallPath(install);

            using (InquiryForm form = new InquiryForm())
            {
                form.Show();
                Application.DoEvents();
                TabControl tabs = Gui.Find<TabControl>(form);
                Assert.Equal(new[] { "1. Problem", "2. Contact", "3. Collect" }, tabs.TabPages.Cast<TabPage>().Select(p => p.Text));
                Gui.Find<RadioButton>(tabs.TabPages[0], r => r.Text == "Connection to a device").Checked = true;
                Gui.Find<TextBox>(tabs.TabPages[0]).Text = "The relay does not answer";
                Gui.Find<CheckBox>(tabs.TabPages[0]).Checked = true;
                Gui.Find<TextBox>(tabs.TabPages[1]).Text = "Jane Doe";

                Button next = Gui.Find<Button>(form, b => b.Text == "Next");
                next.PerformClick();
                next.PerformClick();
                Assert.Same(tabs.TabPages[2], tabs.SelectedTab);

                Gui.Step[] save = Gui.SaveDialog(zip);
                Gui.Answer(
                    Gui.When<ProgressForm>(p => Gui.Find<Button>(p, b => b.Text == "&Store on disc").Visible,
                        progress => Gui.Find<Button>(progress, b => b.Text == "&Store on disc").PerformClick()),
                    save[0],
                    save[1],
                    Gui.When<ProgressForm>(done => Gui.Find<Button>(done, b => b.Text == "&Close").PerformClick()));
                next.PerformClick();
            }

            XmlDocument report = ReadReport(zip, "Report.xml", "Report.xsl");
            Assert.Equal("Connection to a device", Value(report, "Problem description", "In which part of the program does the problem occur?"));
            Assert.Equal("The relay does not answer", Value(report, "Problem description", "Please describe the problem:"));
            Assert.Equal("Yes", Value(report, "Problem description", "The problem can be reproduced"));
            Assert.Equal("Jane Doe", Value(report, "Contact", "Name:"));
            Assert.Null(report.SelectSingleNode("//InfoGroup[GroupName='Contact']/Element[Name='E-mail:']"));
            Assert.Equal(Environment.MachineName, Value(report, "System Preferences", "Machine name"));
            Assert.StartsWith("SOURCES_NAME=Microsoft.Jet.OLEDB.4.0;", Value(report, "OLE DB Providers", "0"));
            Assert.Equal(new FileInfo(template).Length.ToString(), Value(report, "Storage Template Information", "Default Storage Template size"));
            // Both templates, the installed one and the one beside the tool, open with the empty storage's password.
            Assert.Equal("Valid", Value(report, "Storage Template Information", "Default Storage Template connection"));
            Assert.Equal("Valid", Value(report, "Storage Template Information", "Test Storage Template connection"));
        }

        /// <summary>
        /// Points the installed program's folder (HKLM Path) at the given one until disposed.
        /// </summary>
        private sealed class InstallPath : IDisposable
        {
            private readonly object mPrevious;

            public InstallPath(string path)
            {
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Zallanex Electric\FennoZa S1 Studio"))
                {
                    mPrevious = key.GetValue("Path");
                    key.SetValue("Path", path);
                }
            }

            public void Dispose()
            {
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Zallanex Electric\FennoZa S1 Studio"))
                {
                    if (mPrevious == null)
                        key.DeleteValue("Path");
                    else
                        key.SetValue("Path", mPrevious);
                }
            }
        }

        private static XmlDocument ReadReport(string zip, string reportName, string styleSheetName)
        {
            using (ZipArchive archive = ZipFile.OpenRead(zip))
            {
                Assert.NotNull(archive.GetEntry(styleSheetName));
                XmlDocument report = new XmlDocument();
                using (Stream stream = archive.GetEntry(reportName).Open())
                    report.Load(stream);
                return report;
            }
        }

        private static string Value(XmlDocument report, string group, string name)
        {
            return report.SelectSingleNode(string.Format("//InfoGroup[GroupName='{0}']/Element[Name='{1}']/Value", group, name)).InnerText;
        }
    }
}
