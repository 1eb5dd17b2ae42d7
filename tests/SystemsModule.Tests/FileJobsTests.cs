using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Module.General.TLV;
using Studio.View.Module.IEC103.Workers.S30;
using WinFormsUI.Docking;
using Xunit;

namespace SystemsModule.Tests
{
    /// <summary>
    /// The file jobs of the document module (114) on an IEC 103 relay's settings files, through
    /// the command handlers the explorer's menus run, with the IEC 103 module's editor and
    /// comparator installed and the main window's dock panel registered.
    /// </summary>
    public class FileJobsTests
    {
        private static readonly DockPanel sDockPanel = new DockPanel { Dock = DockStyle.Fill };

        static FileJobsTests()
        {
            TestEnvironment.InitDrivers();
            Form mainWindow = new Form { Size = new System.Drawing.Size(800, 600) };
            mainWindow.Controls.Add(sDockPanel);
            mainWindow.Show();
            TestEnvironment.Sites.RegisterSite(KnownExtensionSites.DockPanel, sDockPanel);
            Studio.View.Library.Classes.ViewModulesCollection.Instance.Add(new Studio.View.Module.IEC103.IEC103ViewModule());
            Studio.View.Library.Classes.ViewModulesCollection.Instance.Add(new Studio.View.Module.Document.DocumentModule());
            Studio.View.Library.Classes.ViewModulesCollection.Instance.Install();
        }

        private static IFileProxy Proxy(DataFile file)
        {
            return (IFileProxy)TestEnvironment.Facade.CreateProxy(file);
        }

        [Fact]
        public void AddExistingFile_CopiesTheChosenFileIntoTheFolderAndTheSystem()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataDevice device = system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                DataFileFolder folder = SystemFixture.SettingsFolder(device);
                SystemFixture.Select(folder);

                ModalDialogs.WithModalAnswer(
                    form => TestEnvironment.AnswerFileDialog(form, Path.Combine(TestEnvironment.Iec103Folder, "Feeder A.k3v")),
                    () => CommandManager.GetCommand("NodeAddExistingFile").Execute());

                DataFile file = Assert.Single(folder.Elements.OfType<DataFile>());
                Assert.Equal("Feeder A.k3v", file.Name);
                Assert.Equal(File.ReadAllBytes(Path.Combine(TestEnvironment.Iec103Folder, "Feeder A.k3v")), File.ReadAllBytes(FileUtilities.GetFullPath(file)));
                Assert.Equal("Feeder A.k3v", SystemFixture.Reopen(system.Storage).GetAllChildrenByType<DataFile>().Single().Name);
            }
        }

        /// <summary>
        /// Runs a command whose questions are all answered Yes or OK: the IEC 103 editor asks for
        /// the data model's language when the device's is not among the installed ones (the bridge
        /// stand-in gives the languages no names).
        /// </summary>
        private static void RunAnswered(string command)
        {
            ModalDialogs.WithModalAnswer(TestEnvironment.Accept, () => CommandManager.GetCommand(command).Execute());
        }

        /// <summary>The name and value of each setting the editor shows.</summary>
        private static string[] Settings(Form document)
        {
            var tree = ((Studio.View.Module.Document.SettingsDocument)document).TreeListViewAdv;
            return tree.AllNodes.Select(n => n.Tag).OfType<Studio.View.Module.Document.SettingsDocumentItem>()
                .Select(i => i.Name.Trim() + " = " + i.Value.Trim()).ToArray();
        }

        private static Form OpenDocument(DataFile file)
        {
            SystemFixture.Select(file);
            RunAnswered("NodeOpen");
            TestEnvironment.WaitFor(() => TestEnvironment.Files.OpenFiles.ContainsKey(Proxy(file)), "the file's editor opens");
            Form document = TestEnvironment.Files.OpenFiles[Proxy(file)];
            TestEnvironment.WaitFor(() => Settings(document).Length > 0, "the editor shows the settings: " + TestEnvironment.Texts(document));
            return document;
        }

        [Fact]
        public void OpenFile_ShowsTheSettingsOfTheDataModelWithTheFilesValuesInTheEditor()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataDevice device = system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                DataFile file = SystemFixture.AddSettingsFile(device, "Feeder A.k3v");

                Form document = OpenDocument(file);
                try
                {
                    Assert.IsType<Studio.View.Module.IEC103.Documents.IEC103SettingsDocument>(document);
                    Assert.Contains(document, sDockPanel.Contents.Cast<object>());
                    Assert.Equal(new[] { "Nominal current = 1.00 A", "Trip delay = 0.50 s", "Protection = On", "Pick-up ratio = 95 %" }, Settings(document));
                }
                finally
                {
                    document.Close();
                }
            }
        }

        [Fact]
        public void CompareSettingsFiles_ListsTheSettingsWhoseValuesDiffer()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataDevice device = system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                DataFile fileA = SystemFixture.AddSettingsFile(device, "Feeder A.k3v");
                DataFile fileB = SystemFixture.AddSettingsFile(device, "Feeder B.k3v");

                SystemFixture.Select(fileA);
                RunAnswered("CompareSettingsFileTo");
                SystemFixture.Select(fileB);
                string shown = string.Empty;
                Studio.View.Module.Document.DocumentCompare document = null;
                ModalDialogs.WithModalAnswer(form => { shown += TestEnvironment.Texts(form); TestEnvironment.Accept(form); }, () =>
                {
                    CommandManager.GetCommand("CompareSettingsFiles").Execute();
                    document = (Studio.View.Module.Document.DocumentCompare)sDockPanel.Contents.Single(c => c is Studio.View.Module.Document.DocumentCompare);
                    TestEnvironment.WaitFor(() => document.GetDataForPrint(true).Count > 0 || shown.Length > 0, "the comparison shows rows");
                });
                try
                {
                    Assert.True(shown.Length == 0, shown);
                    var rows = document.GetDataForPrint(true).Select(r => (Studio.View.Module.Document.CompareInfo)r.Tag).ToList();
                    Assert.Equal(new[] { "Nominal current", "Trip delay", "Protection", "Pick-up ratio" }, rows.Select(r => r.NameA));
                    Assert.Equal(new[] { "Nominal current", "Protection" }, rows.Where(r => r.IsConflict).Select(r => r.NameA));
                    Assert.Equal(new[] { "1.00 A", "2.50 A" }, new[] { rows[0].ValueA, rows[0].ValueB });
                    Assert.Equal(new[] { "On", "Off" }, new[] { rows[2].ValueA, rows[2].ValueB });
                }
                finally
                {
                    document.Close();
                }
            }
        }

        /// <summary>
        /// Files that differ only in values, compared with the view set to show only the settings
        /// of the first file alone: no row is shown, and the files are not called identical.
        /// </summary>
        [Fact]
        public void CompareSettingsFiles_NoRowShown_DifferingFilesAreNotCalledIdentical()
        {
            Studio.Settings.Properties.Settings settings = Studio.Settings.Properties.Settings.Default;
            bool[] saved = { settings.SettingsCompareRaportFilterEqual, settings.SettingsCompareRaportFilterNotEqual, settings.SettingsCompareRaportFilterLeftOnly, settings.SettingsCompareRaportFilterRightOnly };
            settings.SettingsCompareRaportFilterEqual = settings.SettingsCompareRaportFilterNotEqual = settings.SettingsCompareRaportFilterRightOnly = false;
            settings.SettingsCompareRaportFilterLeftOnly = true;
            Studio.View.Module.Document.DocumentCompare document = null;
            using (SystemFixture system = new SystemFixture())
            {
                try
                {
                    DataDevice device = system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                    DataFile fileB = SystemFixture.AddSettingsFile(device, "Feeder B.k3v");
                    SystemFixture.Select(SystemFixture.AddSettingsFile(device, "Feeder A.k3v"));
                    RunAnswered("CompareSettingsFileTo");
                    SystemFixture.Select(fileB);
                    ModalDialogs.WithModalAnswer(TestEnvironment.Accept, () =>
                    {
                        CommandManager.GetCommand("CompareSettingsFiles").Execute();
                        document = (Studio.View.Module.Document.DocumentCompare)sDockPanel.Contents.Single(c => c is Studio.View.Module.Document.DocumentCompare);
                        // The commands' tool strip is locked while the files are read.
                        ToolStrip commands = TestEnvironment.AllControls(document).OfType<ToolStrip>().Single(t => t.Items.Cast<ToolStripItem>().Any(i => i.Text.StartsWith(Melrovex.Globalization.LanguageResources.GetString("ViewFilters"))));
                        TestEnvironment.WaitFor(() => commands.Enabled, "the comparison ends");
                    });

                    string shown = TestEnvironment.Texts(document);
                    Assert.DoesNotContain(Melrovex.Globalization.LanguageResources.GetString("TheSettingsAreIdentical"), shown);
                    Assert.Contains(Melrovex.Globalization.LanguageResources.GetString("PleaseResetAllFilters"), shown);
                }
                finally
                {
                    if (document != null)
                        document.Close();
                    settings.SettingsCompareRaportFilterEqual = saved[0];
                    settings.SettingsCompareRaportFilterNotEqual = saved[1];
                    settings.SettingsCompareRaportFilterLeftOnly = saved[2];
                    settings.SettingsCompareRaportFilterRightOnly = saved[3];
                }
            }
        }

        /// <summary>
        /// Runs a command whose dialogs are answered: the option named choice is chosen, a file
        /// dialog gets path, any other question Yes or OK; returns what the dialogs said.
        /// </summary>
        private static string RunWithFile(string command, string choice, string path)
        {
            string shown = string.Empty;
            ModalDialogs.WithModalAnswer(form =>
            {
                shown += TestEnvironment.Texts(form);
                RadioButton option = TestEnvironment.AllControls(form).OfType<RadioButton>().FirstOrDefault(r => r.Text == choice);
                if (option != null)
                    option.Checked = true;
                TestEnvironment.AnswerFileDialog(form, path);
                TestEnvironment.Accept(form);
            }, () => CommandManager.GetCommand(command).Execute());
            return shown;
        }

        [Fact]
        public void ExportSettings_AsCsvAndAsXml_ListsEachSetting()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataDevice device = system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                SystemFixture.Select(SystemFixture.AddSettingsFile(device, "Feeder A.k3v"));
                string csv = Path.Combine(system.Folder, "Feeder A.csv");
                string xml = Path.Combine(system.Folder, "Feeder A.xml");

                string shown = RunWithFile("SettingsFileExport", "CSV", csv) + RunWithFile("SettingsFileExport", "XML", xml);

                Assert.True(File.Exists(csv) && File.Exists(xml), shown);
                string[] rows = File.ReadAllLines(csv);
                Assert.Contains("%RelayType: IEC60870-103", rows);
                Assert.Equal(new[] { "010.001", "010.002", "010.003", "010.004" }, rows.Where(r => r.StartsWith("\"0")).Select(r => r.Substring(1, 7)));
                var settings = System.Xml.Linq.XDocument.Load(xml).Descendants("Parameter").ToDictionary(p => (string)p.Attribute("Name"));
                Assert.Equal(new[] { "Nominal current", "Trip delay", "Protection", "Pick-up ratio" }, settings.Keys);
                Assert.Equal("1 A", (string)settings["Nominal current"].Element("ValuePresentation"));
                Assert.Equal("MAIN", (string)settings["Nominal current"].Parent.Attribute("Name"));
                Assert.Contains("On", settings["Protection"].ToString());
            }
        }

        [Fact]
        public void OpenWithExternalEditor_StartsTheEditorProgramOnTheFile()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataDevice device = system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                DataFile file = SystemFixture.AddSettingsFile(device, "Feeder A.k3v");
                // An editor program in a folder with a space, as on Windows under Program Files:
                // it writes the arguments it gets.
                string folder = Path.Combine(system.Folder, "Text Editor");
                Directory.CreateDirectory(folder);
                string program = Path.Combine(folder, "edit.sh");
                string received = Path.Combine(system.Folder, "arguments.txt");
                File.WriteAllText(program, "#!/bin/sh\nprintf '%s\\n' \"$@\" > '" + received + "'\n");
                System.Diagnostics.Process.Start("chmod", "+x \"" + program + "\"").WaitForExit();
                var editor = new Studio.Data.Facade.FilesManagement.FileExternalEditor("Text editor", program, string.Empty, false);
                TestEnvironment.Files.Editors.Add(editor);
                try
                {
                    SystemFixture.Select(file);
                    ToolStripMenuItem openWith = new ToolStripMenuItem { Tag = new object[] { editor, string.Empty } };
                    CommandManager.GetCommand("NodeOpenWith").Execute(openWith, EventArgs.Empty);

                    TestEnvironment.WaitFor(() => File.Exists(received) && File.ReadAllText(received).Length > 0, "the editor program ran");
                    Assert.Equal(FileUtilities.GetFullPath(file).Replace('\\', '/'), File.ReadAllText(received).Trim().Replace('\\', '/'));
                }
                finally
                {
                    TestEnvironment.Files.Editors.Remove(editor);
                }
            }
        }

        private static StationFolder[] ReadStations(DataFileFolder folder)
        {
            using (S30StationListWorker worker = new S30StationListWorker(folder))
            {
                TestEnvironment.Run(worker);
                return worker.readResultList;
            }
        }

        /// <summary>
        /// Manage stations (the IEC 103 module's list and update workers) on a relay's folder: a
        /// station not present made disabled, then not present again, reads back so each time.
        /// </summary>
        [Fact]
        public void ManageStations_NotPresentToDisabledAndBack_ReadsBackTheNewState()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataFileFolder folder = SystemFixture.SettingsFolder(system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A"));
                foreach (StationFolder.StationState state in new[] { StationFolder.StationState.disabled, StationFolder.StationState.notPresent })
                {
                    StationFolder[] read = ReadStations(folder);
                    StationFolder[] changed = read.Select(s => new StationFolder(s.Name, s.Name == "S05" ? state : s.State)).ToArray();
                    using (S30StationFoldersUpdateWorker worker = new S30StationFoldersUpdateWorker(TestEnvironment.Facade, folder, read, changed))
                    {
                        string messages = TestEnvironment.Run(worker);
                        Assert.True(worker.Succeeded, messages);
                    }
                    Assert.Equal(state, ReadStations(folder)[5].State);
                }
            }
        }

        /// <summary>
        /// The explorer's tree sorter: a station folder and a file of one relay folder come out
        /// folder first whichever is listed first.
        /// </summary>
        [Fact]
        public void TreeSorter_FolderAndFile_SortAlikeInEitherOrder()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataFile file = SystemFixture.AddSettingsFile(system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A"), "Feeder A.k3v");
                DataFileFolder station = new DataFileFolder(-1, (int)FileFolderEnum.Station, "S05", "S05", string.Empty, "*.*", file.Parent);
                SystemFixture.Container.Insert(station, file.Parent);
                TLVModel model = new TLVModel(system.General.NodeHelpers);
                model.Insert(system.Storage);
                // The station folder's node as its node helper makes it from its proxy.
                TLVElement[] nodes = { new Studio.View.Module.IEC103.TLV.Elements.IEC103S30StationFolderTLVElement(new Studio.Data.Driver.Iec103.Iec103S30StationFolderProxy(station)), model.FindNodeInFlatList(file) };
                TLVElement[] reversed = Enumerable.Reverse(nodes).ToArray();

                Array.Sort(nodes, new TLVElementSorter());
                Array.Sort(reversed, new TLVElementSorter());

                Assert.Equal(new IElement[] { station, file }, nodes.Select(n => n.Data.Data));
                Assert.Equal(new IElement[] { station, file }, reversed.Select(n => n.Data.Data));
            }
        }
    }
}
