using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Facade.Workers;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.TLV;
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
    

        [Fact]
        public void ExportSelectedElements_ThenImportThemIntoAnotherSystem_CopiesTheBayWithItsDeviceAndFiles()
        {
            string archive;
            using (SystemFixture system = new SystemFixture())
            {
                DataBay bay = system.AddBay("North", "110kV", "Feeder 1");
                DataDevice device = system.AddIec103Device(bay, "Relay A");
                SystemFixture.AddSettingsFile(device, "Feeder A.k3v");
                system.AddBay("South", "20kV", "Feeder 9");
                archive = Path.Combine(system.Folder, "North." + Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive);

                // NodeExportSystem: the system as a check-box tree, the North substation checked.
                SelectableTLVModel model;
                using (LoadSelectableSystemWorker load = new LoadSelectableSystemWorker(system.StorageProxy, SystemStructureLevelEnum.System, system.General.NodeHelpers, new ExportNodeSelector()) { Filter = SelectableTLVModel.SelectableTLVModelFilter.ExportSystemElements })
                {
                    TestEnvironment.Run(load);
                    Assert.True(load.Succeeded);
                    model = load.Model;
                }
                model.FindNodeInFlatList(bay.Parent.Parent).IsSelected = CheckState.Checked;
                using (ExportSystemElementsWorker export = new ExportSystemElementsWorker(model, archive))
                {
                    string messages = TestEnvironment.Run(export);
                    Assert.True(export.Succeeded, messages);
                }
            }

            using (SystemFixture other = new SystemFixture("Other"))
            {
                string path = other.Storage.Path;
                // Import system elements: the open system is closed, the archive read into a
                // check-box tree, the checked elements written into the system's file.
                SystemFixture.Container.RemoveStorage(other.Storage);
                SelectableTLVModel model;
                using (LoadSelectableSystemWorker load = new LoadSelectableSystemWorker(archive, TestEnvironment.NewTempFolder(), SystemStructureLevelEnum.System, other.General.NodeHelpers, TestEnvironment.Facade.Drivers, new ImportNodeSelector()) { Filter = SelectableTLVModel.SelectableTLVModelFilter.ImportSystemElements })
                {
                    string messages = TestEnvironment.Run(load);
                    Assert.True(load.Succeeded, messages);
                    model = load.Model;
                }
                Assert.Equal(new[] { "North" }, model.Root.Data.Data.Elements.Cast<IElement>().Select(e => e.Name));
                model.Root.IsSelected = CheckState.Checked;
                using (ImportSystemElementsWorker import = new ImportSystemElementsWorker(model, string.Empty, path, false))
                {
                    string messages = TestEnvironment.Run(import);
                    Assert.True(import.Succeeded, messages);
                }

                DataStorage reopened = SystemFixture.Reopen(path);
                DataDevice device = reopened.GetAllChildrenByType<DataDevice>().Single();
                Assert.Equal("Relay A", device.Name);
                Assert.Equal("Feeder 1", device.Parent.Name);
                DataFile file = device.GetAllChildrenByType<DataFile>().Single();
                Assert.True(File.Exists(Studio.Data.Library.FileUtilities.GetFullPath(file)));
            }
        }
    }
}
