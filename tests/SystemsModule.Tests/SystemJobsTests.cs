using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Facade.Workers;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.TLV;
using Studio.View.Module.Systems.Dialogs;
using Studio.View.Module.Systems.Managers.Compare;
using Studio.View.Module.Systems.TLV;
using Studio.View.Module.Systems.Workers;
using Syncfusion.XlsIO;
using Xunit;

namespace SystemsModule.Tests
{
    /// <summary>
    /// The system-wide jobs of the Systems module (119) on a system made and loaded as the program
    /// does, through the workers its command handlers start.
    /// </summary>
    public class SystemJobsTests
    {
        [Fact]
        public void ExportDevicesList_WritesOneRowPerDeviceIntoAnXlsFile()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataBay bay = system.AddBay("North", "110kV", "Feeder 1");
                system.AddIec103Device(bay, "Relay A");
                system.AddIec103Device(bay, "Relay B");
                string path = Path.Combine(system.Folder, "devices.xls");

                using (ExportDevicesListWorker worker = new ExportDevicesListWorker(system.StorageProxy, path))
                {
                    TestEnvironment.Run(worker);
                    Assert.True(worker.Succeeded);
                }

                using (ExcelEngine engine = new ExcelEngine())
                {
                    IWorksheet sheet = engine.Excel.Workbooks.Open(path).Worksheets[0];
                    Assert.Equal("Exported devices list", sheet.Name);
                    Assert.Equal("Relay A", sheet[2, 1].Text);
                    Assert.Equal("Relay B", sheet[3, 1].Text);
                    Assert.Contains("Feeder 1", sheet[2, 2].Text);
                    Assert.Equal("PK 431", sheet[2, 3].Text);
                    Assert.True(string.IsNullOrEmpty(sheet[4, 1].Text));
                }
            }
        }
    

        /// <summary>
        /// NodeExportSystem: the system as a check-box tree, the element checked, the checked
        /// part packed into a system archive.
        /// </summary>
        private static string ExportSystemElement(SystemFixture system, IElement element)
        {
            string archive = Path.Combine(TestEnvironment.NewTempFolder(), element.Name + "." + Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive);
            SelectableTLVModel model;
            using (LoadSelectableSystemWorker load = new LoadSelectableSystemWorker(system.StorageProxy, SystemStructureLevelEnum.System, system.General.NodeHelpers, new ExportNodeSelector()) { Filter = SelectableTLVModel.SelectableTLVModelFilter.ExportSystemElements })
            {
                TestEnvironment.Run(load);
                Assert.True(load.Succeeded);
                model = load.Model;
            }
            model.FindNodeInFlatList(element).IsSelected = CheckState.Checked;
            using (ExportSystemElementsWorker export = new ExportSystemElementsWorker(model, archive))
            {
                string messages = TestEnvironment.Run(export);
                Assert.True(export.Succeeded, messages);
            }
            return archive;
        }

        /// <summary>
        /// Import system elements into the system at path (closed, as the handler closes it): the
        /// archive read into a check-box tree, all of it checked and written into the system's
        /// file; a question is answered with choice.
        /// </summary>
        private static string ImportSystemElements(string archive, string path, out bool succeeded, DialogResult choice = DialogResult.None)
        {
            SelectableTLVModel model;
            using (LoadSelectableSystemWorker load = new LoadSelectableSystemWorker(archive, TestEnvironment.NewTempFolder(), SystemStructureLevelEnum.System, TestEnvironment.General.NodeHelpers, TestEnvironment.Facade.Drivers, new ImportNodeSelector()) { Filter = SelectableTLVModel.SelectableTLVModelFilter.ImportSystemElements })
            {
                string messages = TestEnvironment.Run(load);
                Assert.True(load.Succeeded, messages);
                model = load.Model;
            }
            model.Root.IsSelected = CheckState.Checked;
            using (ImportSystemElementsWorker import = new ImportSystemElementsWorker(model, string.Empty, path, false))
            {
                import.WaitingForUserChoice += (sender, e) => import.ChoiceResult = choice;
                string messages = TestEnvironment.Run(import);
                succeeded = import.Succeeded;
                return messages;
            }
        }

        [Fact]
        public void ExportSelectedElements_ThenImportThemIntoAnotherSystem_CopiesTheSubstationWithItsDeviceAndFiles()
        {
            string archive;
            // a system named other than its file: the archive's copy is named after the file
            using (SystemFixture system = new SystemFixture("Plant", "NewSystem"))
            {
                DataBay bay = system.AddBay("North", "110kV", "Feeder 1");
                SystemFixture.AddSettingsFile(system.AddIec103Device(bay, "Relay A"), "Feeder A.k3v");
                system.AddBay("South", "20kV", "Feeder 9");
                archive = ExportSystemElement(system, bay.Parent.Parent);
            }

            using (SystemFixture other = new SystemFixture("Other"))
            {
                string path = other.Storage.Path;
                SystemFixture.Container.RemoveStorage(other.Storage);
                bool succeeded;
                string messages = ImportSystemElements(archive, path, out succeeded);
                Assert.True(succeeded, messages);

                DataStorage reopened = SystemFixture.Reopen(path);
                Assert.Equal(new[] { "North" }, reopened.Elements.Cast<IElement>().Select(e => e.Name));
                DataDevice device = reopened.GetAllChildrenByType<DataDevice>().Single();
                Assert.Equal("Relay A", device.Name);
                Assert.Equal("Feeder 1", device.Parent.Name);
                DataFile file = device.GetAllChildrenByType<DataFile>().Single();
                Assert.True(File.Exists(Studio.Data.Library.FileUtilities.GetFullPath(file)));
            }
        }

        [Fact]
        public void ImportSystemElements_ANameThatExistsAtTheDestination_IsSkippedWithTheProgramsMessage()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataBay bay = system.AddBay("North", "110kV", "Feeder 1");
                system.AddIec103Device(bay, "Relay A");
                string archive = ExportSystemElement(system, bay.Parent.Parent);
                SystemFixture.Container.Delete(system.Storage.GetAllChildrenByType<DataDevice>().Single());
                string path = system.Storage.Path;
                SystemFixture.Container.RemoveStorage(system.Storage);

                bool succeeded;
                string messages = ImportSystemElements(archive, path, out succeeded, DialogResult.No);

                Assert.Contains(Melrovex.Globalization.LanguageResources.GetString("AnotherElementExistsAtDestination") + ": Plant\\North", messages);
                Assert.Contains(Melrovex.Globalization.LanguageResources.GetString("ElementHasBeenSkippedDuringImport"), messages);
                Assert.Empty(SystemFixture.Reopen(path).GetAllChildrenByType<DataDevice>());
            }
        }

        [Fact]
        public void SynchronizeSystemDialog_CopyAllDifferences_BringsTheOtherSystemsDeviceAndFileIn()
        {
            string comparedPath;
            using (SystemFixture compared = new SystemFixture("Site"))
            {
                DataBay bay = compared.AddBay("North", "110kV", "Feeder 1");
                SystemFixture.AddSettingsFile(compared.AddIec103Device(bay, "Relay A"), "Feeder B.k3v");
                compared.AddIec103Device(bay, "Relay B");
                comparedPath = compared.Storage.Path;
            }
            using (SystemFixture system = new SystemFixture())
            {
                system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                string path = system.Storage.Path;
                SystemFixture.Container.RemoveStorage(system.Storage);
                // The dialog loads the other system and, once shown, compares them behind progress
                // dialogs that close by themselves; Copy all differences asks first.
                using (SystemSynchronizationDialog dialog = new SystemSynchronizationDialog(path, comparedPath, TestEnvironment.Facade.Drivers))
                {
                    dialog.Show();
                    ModalDialogs.WithModalAnswer(form =>
                    {
                        if (!(form is Studio.View.Controls.Dialog.ProgressDialog))
                            TestEnvironment.Accept(form);
                    }, () => ((ToolStrip)dialog.Controls.Find("mToolStrip", true)[0]).Items["tsbCopyAllDifferences"].PerformClick());
                    dialog.Close();
                }

                DataStorage reopened = SystemFixture.Reopen(path);
                Assert.Equal(new[] { "Relay A", "Relay B" }, reopened.GetAllChildrenByType<DataDevice>().Select(d => d.Name).OrderBy(n => n));
                DataFile file = reopened.GetAllChildrenByType<DataFile>().Single();
                Assert.Equal("Feeder B.k3v", file.Name);
                Assert.True(File.Exists(Studio.Data.Library.FileUtilities.GetFullPath(file)));
            }
        }

        /// <summary>
        /// The synchronize dialog's tree sorter: a station folder and a record file of one
        /// disturbance record folder come out folder first whichever is listed first.
        /// </summary>
        [Fact]
        public void SyncTreeSorter_FolderAndFile_SortAlikeInEitherOrder()
        {
            DataFileFolder records = new DataFileFolder(-1, (int)FileFolderEnum.DR, string.Empty, "DR", string.Empty, "*.*", null);
            IElement[] elements = { new DataFileFolder(-1, (int)FileFolderEnum.Station, "S05", "S05", string.Empty, "*.*", records), new DataFile("A0001.cfg", records) };
            List<TLVElement> nodes = elements.Select(e => new TLVElement(null, e.Name) { Tag = new CompareEntry(e, new EmptyElement(), null) }).ToList();
            List<TLVElement> reversed = Enumerable.Reverse(nodes).ToList();

            nodes.Sort(new TLVSyncElementSorter());
            reversed.Sort(new TLVSyncElementSorter());

            Assert.Equal(new[] { "S05", "A0001.cfg" }, nodes.Select(n => n.Name));
            Assert.Equal(new[] { "S05", "A0001.cfg" }, reversed.Select(n => n.Name));
        }

        [Fact]
        public void ExportFiles_CopiesTheChosenFilesUnderTheirPlaceInTheSystem()
        {
            using (SystemFixture system = new SystemFixture())
            {
                DataDevice device = system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                DataFile file = SystemFixture.AddSettingsFile(device, "Feeder A.k3v");
                string destination = TestEnvironment.NewTempFolder();

                using (ExportFilesWorker worker = new ExportFilesWorker(new[] { file }, destination, false, TestEnvironment.Files))
                {
                    string messages = TestEnvironment.Run(worker);
                    Assert.True(worker.Succeeded, messages);
                }

                string exported = Directory.GetFiles(destination, "*.k3v", SearchOption.AllDirectories).Single();
                Assert.Equal(File.ReadAllBytes(Path.Combine(TestEnvironment.Iec103Folder, "Feeder A.k3v")), File.ReadAllBytes(exported));
                Assert.Contains(Path.Combine("North", "110kV", "Feeder 1", "Relay A"), exported);
            }
        }

        [Fact]
        public void ConvertSettingsFiles_OfASystemWithoutSettingsFiles_IsRefusedWithTheProgramsMessage()
        {
            List<string> shown = new List<string>();
            WithSystemsModule(() =>
            {
                using (SystemFixture system = new SystemFixture())
                {
                    system.AddIec103Device(system.AddBay("North", "110kV", "Feeder 1"), "Relay A");
                    Assert.NotNull(system.StorageProxy);

                    ModalDialogs.WithModalAnswer(form =>
                    {
                        shown.Add(string.Join("|", form.Controls.Find("mTextLabel", true).Select(c => c.Text)));
                        form.Close();
                    }, () => Studio.Infrastructure.CommandManager.GetCommand("ConvertSettingsFiles").Execute());
                }
            });
            Assert.Equal(new[] { Melrovex.Globalization.LanguageResources.GetString("ConvertNoSettingsFiles") + "." }, shown);
        }

        /// <summary>
        /// The explorer's Rename of a system: the general module's UpdateNode, which unloads the
        /// system, renames its file through the container and loads it again (the Systems module's
        /// handlers), then updates the system's record; then the Properties panel's rename.
        /// </summary>
        [Fact]
        public void RenameSystem_TheFileFolderAndNameFollowWithoutAnErrorBox()
        {
            List<string> shown = new List<string>();
            WithSystemsModule(() =>
            {
                using (SystemFixture system = new SystemFixture("Works"))
                {
                    system.AddBay("North", "110kV", "Feeder 1");

                    // the progress dialog of the system's loading closes by itself
                    ModalDialogs.WithModalAnswer(form =>
                    {
                        if (form is Studio.View.Controls.Dialog.ProgressDialog)
                            return;
                        shown.Add(string.Join("|", form.Controls.Find("mTextLabel", true).Select(c => c.Text)));
                        form.Close();
                    }, () => system.General.UpdateNode(system.StorageProxy, "Plant", string.Empty));

                    Assert.Empty(shown);
                    Assert.Equal("Plant", system.Storage.Name);
                    Assert.Equal(Path.Combine(system.Folder, "Plant.s1s"), system.Storage.Path);
                    Assert.False(Directory.Exists(Path.Combine(system.Folder, "Works_s1s")));

                    // the Properties panel's Name: the grid has written the new name when it reports the
                    // change, and Mono's event gives the new name as the old value too
                    var panel = new Studio.View.Panel.Properties.PanelModule();
                    var proxy = system.StorageProxy;
                    Invoke(panel, "OnSelectionChanged", new Melrovex.Common.EventArgs<Studio.Data.Library.IElementProxy>(proxy));
                    proxy.Name = "Mill";
                    ModalDialogs.WithModalAnswer(form => { if (!(form is Studio.View.Controls.Dialog.ProgressDialog)) form.Close(); },
                        () => Invoke(panel, "OnPropertyValueChanged", new PropertyValueChangedEventArgs(new NameItem(proxy), "Mill")));
                    Assert.Equal(Path.Combine(system.Folder, "Mill.s1s"), system.Storage.Path);
                    Assert.False(Directory.Exists(Path.Combine(system.Folder, "Plant_s1s")));
                    Assert.Equal(new[] { "North" }, SystemFixture.Reopen(system.Storage).Elements.Cast<IElement>().Select(e => e.Name));
                    Assert.True(Directory.Exists(Path.Combine(system.Folder, "Mill_s1s", "North", "110kV", "Feeder 1")));
                }
            });
        }

        /// <summary>Runs the body with the Systems module installed on the program's main menus.</summary>
        private static void WithSystemsModule(System.Action body)
        {
            TestEnvironment.Sites.RegisterSite(Studio.Infrastructure.KnownExtensionSites.MainMenuStrip, ModuleTests.NewMenuWithFileMenu());
            TestEnvironment.Sites.RegisterSite(Studio.Infrastructure.KnownExtensionSites.StartPageMainMenuStrip, ModuleTests.NewMenuWithFileMenu());
            var module = new Studio.View.Module.Systems.ViewModule();
            try
            {
                Assert.True(module.Install());
                body();
            }
            finally
            {
                module.Uninstall();
                TestEnvironment.Sites.UnregisterSite(Studio.Infrastructure.KnownExtensionSites.MainMenuStrip);
                TestEnvironment.Sites.UnregisterSite(Studio.Infrastructure.KnownExtensionSites.StartPageMainMenuStrip);
            }
        }

        private static void Invoke(object target, string method, params object[] args)
        {
            target.GetType().GetMethod(method, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(target, new object[] { null }.Concat(args).ToArray());
        }

        /// <summary>The grid's row of an element's Name.</summary>
        private class NameItem : GridItem
        {
            private readonly object mProxy;
            public NameItem(object proxy) { mProxy = proxy; }
            public override GridItemCollection GridItems { get { return null; } }
            public override GridItemType GridItemType { get { return GridItemType.Property; } }
            public override string Label { get { return "Name"; } }
            public override GridItem Parent { get { return null; } }
            public override System.ComponentModel.PropertyDescriptor PropertyDescriptor { get { return System.ComponentModel.TypeDescriptor.GetProperties(mProxy)["Name"]; } }
            public override object Value { get { return PropertyDescriptor.GetValue(mProxy); } }
            public override bool Select() { return false; }
        }
    }
}
