using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using NPOI.HSSF.UserModel;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Facade;
using Studio.Data.Facade.Settings.Export;
using Studio.Data.Facade.Settings.Export.Txt;
using Studio.Data.Facade.Settings.Export.Xls;
using Studio.Data.Facade.Settings.Export.XmlBased.Xml;
using Studio.Data.Facade.Settings.Export.XmlBased.Xrio;
using Studio.Data.Facade.Settings.Import;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Xunit;

namespace Facade.Tests
{
    public class FacadeJobsTests
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        private readonly DataStorage storage;
        private readonly DataDevice device;
        private readonly IFileProxy settingsProxy;

        public FacadeJobsTests()
        {
            Directory.CreateDirectory(folder);
            storage = new DataStorage("Plant", "", Path.Combine(folder, "Plant.mdb"), null);
            var subStation = new DataSubStation(1, "North", storage);
            storage.Elements.Add(subStation);
            var voltageLevel = new DataVoltageLevel(2, "110kV", subStation);
            subStation.Elements.Add(voltageLevel);
            var bay = new DataBay(3, "Feeder1", voltageLevel);
            voltageLevel.Elements.Add(bay);
            device = new DataDevice(10, (int)ProtocolTypeEnum.Courier, "Relay1", "", "P141", "P141311A1M0360J", "P141311A1M0360J", "", "", "", "4711", "", "", "", bay);
            bay.Elements.Add(device);
            var port = new DataDevicePort(4, (int)ProtocolTypeEnum.Courier, true, device);
            device.Elements.Add(port);
            var settings = new DataFileFolder(6, (int)FileFolderEnum.Settings, "Settings", "Settings", "", "*.set", port);
            port.Elements.Add(settings);
            var file = new DataFile(7, "Group1.set", "", settings);
            settings.Elements.Add(file);
            settingsProxy = (IFileProxy)new FileProxyFactory().Create(file);
            Directory.CreateDirectory(Path.GetDirectoryName(settingsProxy.Path));
            System.IO.File.WriteAllLines(settingsProxy.Path, new[]
            {
                "9|4|Rated current|5|A|1|10|0.5|Analogue",
                "9|5|Trip delay|0.2|s|0|10|0.01|Analogue",
            });
        }

        private static DataFacade LoadDrivers()
        {
            // The drivers are found beside the program, in the current directory.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            var facade = new DataFacade();
            facade.Initialize(IntPtr.Zero, Path.GetTempPath());
            return facade;
        }

        private static void Run(BackgroundOperation worker)
        {
            worker.RunWorkerAsync();
            while (worker.IsBusy)
                Thread.Sleep(10);
        }

        [Fact]
        public void DriversLoadFromTheOutputFolder()
        {
            DataFacade facade = LoadDrivers();

            Assert.Equal("Studio.Data.Driver.VelraBex.DriverManager", facade.Drivers.GetManager((int)ProtocolTypeEnum.M_Socket).GetType().FullName);
            Assert.IsType<TestDriverManager>(facade.Drivers.GetManager((int)ProtocolTypeEnum.Courier));
            Assert.Equal("Studio.Data.Driver.Modbus.DriverManager", facade.Drivers.GetManager((int)ProtocolTypeEnum.Modbus).GetType().FullName);
            // The drivers' proxy factories join the facade's own.
            Assert.Contains(facade.ProxyFactories, f => f.GetType().Name == "NonMelrovexDeviceProxyFactory");
            Assert.IsType<StorageProxy>(facade.CreateProxy(storage));
        }

        private ExporterProperties ExportProperties(string path)
        {
            // The properties ExportSettingsFileWorker hands its exporters.
            var settingsFile = (AFileSetting)LoadDrivers().Drivers.GetManager(device.ProtocolType)
                .GetFileWrapper(settingsProxy.Path, device, FileFolderEnum.Settings, true);
            Assert.Equal(0, settingsFile.Read());
            return new ExporterProperties
            {
                OutputFilePath = path, SettingsFile = settingsFile, ProtocolType = ProtocolTypeEnum.Courier,
                DeviceModel = device.Model, DeviceFullModel = device.PresentedModel, DeviceSerialNumber = device.Serial,
                DeviceType = device.Type, DeviceRelayType = "COURIER", DeviceSoftwareVersion = "", ExportHidden = true, ExportReadonly = true,
            };
        }

        [Theory]
        [InlineData(ExportFormat.Txt, "txt")]
        [InlineData(ExportFormat.Xml, "xml")]
        [InlineData(ExportFormat.Xrio, "xrio")]
        [InlineData(ExportFormat.Xls, "xls")]
        public void SettingsFileIsExported(ExportFormat format, string extension)
        {
            string path = Path.Combine(folder, "export." + extension);
            if (format == ExportFormat.Xrio)
                // XRIO takes its own setting types.
                System.IO.File.WriteAllText(settingsProxy.Path, System.IO.File.ReadAllText(settingsProxy.Path).Replace("|Analogue", "|FloatNumber"));
            ExporterProperties properties = ExportProperties(path);
            AbstractExporter exporter = format == ExportFormat.Txt ? new TxtExporter(properties)
                : format == ExportFormat.Xml ? new XmlExporter(properties, false)
                : format == ExportFormat.Xrio ? (AbstractExporter)new XrioExporter(properties) : new XlsExporter(properties);

            Assert.True(exporter.Export());

            string text = format == ExportFormat.Xls
                ? string.Join(";", new HSSFWorkbook(System.IO.File.OpenRead(path)).GetSheet("Settings").Cast<NPOI.SS.UserModel.IRow>()
                    .Select(r => string.Join(",", r.Cells.Select(c => c.ToString()))))
                : System.IO.File.ReadAllText(path);
            Assert.Contains("Rated current", text);
            Assert.Contains("0.2", text);
        }

        [Theory]
        [InlineData(ExportFormat.Csv, "csv", "CSV")]
        [InlineData(ExportFormat.Cape, "cape", "CAPE")]
        public void SettingsFileIsExportedByTheWorker(ExportFormat format, string extension, string fileType)
        {
            // As the Document module's settings export runs it.
            string path = Path.Combine(folder, "export." + extension);
            var worker = new ExportSettingsFileWorker(LoadDrivers(), settingsProxy, path, format, true, true, false);
            Run(worker);

            Assert.True(worker.Succeeded, worker.Message);
            string text = System.IO.File.ReadAllText(path);
            Assert.Contains("%FileType: " + fileType, text);
            // The worker fills the header from the device and its protocol.
            Assert.Contains("%RelayType: COURIER", text);
            Assert.Contains("%SerialNumber: 4711", text);
            Assert.Contains("Trip delay\", \"Setting\", \"0.2\"", text);
        }

        [Theory]
        [InlineData(ImportFormat.Xls, "xls", "9|4|Rated current|5|A|1|10|0.5|Analogue", "|5|A|", "|7|A|")]
        [InlineData(ImportFormat.Xml, "xml", "9|4|Protection|Enabled|||||SelectionTable", "|Enabled|", "|Disabled|")]
        [InlineData(ImportFormat.Xml, "xml", "9|4|IP address|192.168.0.7|||||IpAddress", "|192.168.0.7|", "|10.0.0.1|")]
        public void ExportedSettingsAreImportedBack(ImportFormat format, string extension, string setting, string exported, string changed)
        {
            System.IO.File.WriteAllText(settingsProxy.Path, setting);
            string path = Path.Combine(folder, "template." + extension);
            ExporterProperties properties = ExportProperties(path);
            Assert.True(format == ImportFormat.Xls ? new XlsExporter(properties).Export() : new XmlExporter(properties, false).Export());
            System.IO.File.WriteAllText(settingsProxy.Path, setting.Replace(exported, changed));

            var worker = new ImportSettingsFileWorker(LoadDrivers(), settingsProxy, path, format);
            Run(worker);

            Assert.True(worker.Succeeded, worker.Message);
            // The value the settings file had when it was exported is back.
            Assert.Equal(setting.Split('|')[3], System.IO.File.ReadAllText(settingsProxy.Path).Split('|')[3]);
        }

        [Fact]
        public void AnImportCancelledBeforeTheOldFormatQuestionEnds()
        {
            // An Excel template of the old format 1.0, which the importer asks about.
            string path = Path.Combine(folder, "template.xls");
            Assert.True(new XlsExporter(ExportProperties(path)).Export());
            HSSFWorkbook book;
            using (var stream = System.IO.File.OpenRead(path))
                book = new HSSFWorkbook(stream);
            book.GetSheet("Relay").GetRow(1).GetCell(1).SetCellValue("1.0");
            using (var stream = System.IO.File.Create(path))
                book.Write(stream);
            var worker = new ImportSettingsFileWorker(LoadDrivers(), settingsProxy, path, ImportFormat.Xls);
            // The user cancels as the template import starts.
            string importing = Melrovex.Globalization.LanguageResources.GetString("ExcelTemplateImportInProgress") + "...";
            worker.MessageChanged += (s, e) => { if (e.Content == importing) worker.Cancel(); };

            worker.RunWorkerAsync();
            for (int i = 0; i < 1000 && worker.IsBusy; i++)
                Thread.Sleep(10);

            Assert.False(worker.IsBusy);
            Assert.True(worker.Canceled);
        }

        [Fact]
        public void ScanNetworkListIsExportedToDoc()
        {
            DataDevicePort port = device.GetAllChildrenByType<DataDevicePort>()[0];
            var connections = new DataConnectionFolder(port) { Name = "Connections" };
            port.Elements.Add(connections);
            var connection = new DataEthernetConnection(5, "Lan", "", connections);
            connections.Elements.Add(connection);
            var list = new ListView();
            list.Items.Add(new ListViewItem(new[] { "P141", "P141311A1M0360J", "4711", "57", "1", "192.168.0.7" }));
            string path = Path.Combine(folder, "scan.doc");

            Assert.True(new ExportScanNetworkListFileWorker(connection, list.Items, "", path, false).Export());

            using (var archive = ZipFile.OpenRead(path))
            using (var reader = new StreamReader(archive.GetEntry("word/document.xml").Open()))
            {
                string body = reader.ReadToEnd();
                Assert.Contains("P141311A1M0360J", body);
                Assert.Contains("192.168.0.7", body);
            }
        }

        [Fact]
        public void DevicesListIsExportedToXls()
        {
            string path = Path.Combine(folder, "devices.xls");
            var worker = new ExportDevicesListWorker((StorageProxy)new StorageProxyFactory().Create(storage), path);
            Run(worker);

            Assert.True(worker.Succeeded, worker.Message);
            var sheet = new HSSFWorkbook(System.IO.File.OpenRead(path)).GetSheetAt(0);
            Assert.Equal("Exported devices list", sheet.SheetName);
            Assert.Equal("Relay1", sheet.GetRow(1).GetCell(0).StringCellValue);
            Assert.Contains("4711", string.Join(",", sheet.GetRow(1).Cells.Select(c => c.ToString())));
        }

        [Fact]
        public void SystemIsCreatedCompactedReloadedReadAndDeletedByTheStorageWorker()
        {
            // As File > New System, Compact System, and Delete System run it, on the template beside the program.
            DataFacade facade = LoadDrivers();
            facade.MainContainer.AppVersion = "5.1.0.0";
            string path = Path.Combine(folder, "Site.s1s");
            var create = new StorageOperationWorker(facade, "Site", "North grid", path, "*_*_*", StorageOperationWorker.StorageOperation.New);
            Run(create);
            Assert.True(create.Succeeded, create.Message);
            // The explorer makes the new system's proxy.
            var proxy = (StorageProxy)facade.CreateProxy(create.Storage);
            Run(new StorageOperationWorker(facade, proxy, StorageOperationWorker.StorageOperation.Load));
            Assert.True(create.Storage.IsLoaded);
            // Stations added and taken away again leave free space in the file.
            for (int i = 0; i < 40; i++)
                facade.MainContainer.Insert(new DataSubStation(-1, "S" + i, new string('x', 200), null), create.Storage);
            foreach (IElement station in create.Storage.Elements.ToList().Skip(1))
                facade.MainContainer.Delete(station);
            long size = new FileInfo(path).Length;

            var compact = new StorageOperationWorker(facade, proxy, StorageOperationWorker.StorageOperation.Compact);
            Run(compact);

            Assert.True(compact.Succeeded, compact.Message);
            Assert.True(new FileInfo(path).Length < size);
            Assert.Equal(new[] { path }, Directory.GetFiles(folder, "Site.s1s*"));
            Run(new StorageOperationWorker(facade, proxy, StorageOperationWorker.StorageOperation.Reload));
            Assert.Equal("S0", Assert.Single(create.Storage.Elements).Name);
            // Closed, it is read by the storage manager as another system is (import, synchronisation).
            Run(new StorageOperationWorker(facade, proxy, StorageOperationWorker.StorageOperation.Unload));
            var manager = new Studio.Data.Facade.StorageManager.StorageManager(path);
            manager.InitializeConnection();
            Assert.Equal("S0", Assert.Single(manager.GetSystemStructure().Elements).Name);
            manager.CloseConnection();

            var delete = new StorageOperationWorker(facade, proxy, StorageOperationWorker.StorageOperation.Delete);
            delete.WaitingForUserChoice += (s, e) => delete.ChoiceResult = DialogResult.Yes;
            Run(delete);

            Assert.True(delete.Succeeded, delete.Message);
            Assert.False(System.IO.File.Exists(path));
            Assert.False(Directory.Exists(Path.Combine(folder, "Site_s1s")));
        }

        [Fact]
        public void AnsweringNoToDeletingAFolderLeavesItsReadOnlyFilesReadOnly()
        {
            DataFacade facade = LoadDrivers();
            System.IO.File.SetAttributes(settingsProxy.Path, FileAttributes.ReadOnly);
            var delete = new DeleteElementWorker(facade, new Studio.Data.Facade.FilesManagement.FilesManager(), facade.CreateProxy(settingsProxy.Data.Parent));
            delete.WaitingForUserChoice += (s, e) => delete.ChoiceResult = DialogResult.No;
            Run(delete);

            Assert.True(delete.Canceled, delete.Message);
            Assert.Equal(FileAttributes.ReadOnly, System.IO.File.GetAttributes(settingsProxy.Path) & FileAttributes.ReadOnly);
        }

        [Fact]
        public void RecentSystemsAreSavedAndReadBack()
        {
            string system = Path.Combine(folder, "Plant.mdb");
            MRUSystems.Instance.Add(system);

            var read = new MRUSystems();
            read.Load();

            Assert.Equal(system, read.Collection.First().Path);
            MRUSystems.Instance.Remove(system);
        }
    }
}
