using System;
using System.IO;
using System.Linq;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Xunit;

namespace SystemsModule.Tests
{
    /// <summary>
    /// A new system made and loaded as the Systems module's New system does (StorageOperationWorker);
    /// devices are added as the device wizard adds them (DeviceOperationWorker under the selected
    /// element).
    /// </summary>
    internal sealed class SystemFixture : IDisposable
    {
        public readonly string Folder = TestEnvironment.NewTempFolder();

        public SystemFixture(string name = "Plant", string fileName = null)
        {
            TestEnvironment.InitDrivers();
            Storage = NewSystem(name, Path.Combine(Folder, (fileName ?? name) + ".s1s"));
        }

        public static IContainerFacade Container
        {
            get { return TestEnvironment.Facade.MainContainer; }
        }

        public DataStorage Storage { get; private set; }

        public StorageProxy StorageProxy
        {
            get { return (StorageProxy)TestEnvironment.Facade.CreateProxy(Storage); }
        }

        public Studio.View.Module.General.ViewModule General
        {
            get { return TestEnvironment.General; }
        }

        // The password the New system dialog hands on when none is typed.
        public static DataStorage NewSystem(string name, string path)
        {
            using (StorageOperationWorker worker = new StorageOperationWorker(TestEnvironment.Facade, name, string.Empty, path, "*_*_*", StorageOperationWorker.StorageOperation.New))
            {
                string messages = TestEnvironment.Run(worker);
                Assert.True(worker.Succeeded, messages);
                Container.LoadStorage(worker.Storage);
                Assert.True(worker.Storage.IsLoaded);
                return worker.Storage;
            }
        }

        /// <summary>Opens a system file as Open system does and loads it.</summary>
        public static DataStorage Reopen(string path)
        {
            using (StorageOperationWorker worker = new StorageOperationWorker(TestEnvironment.Facade, Path.GetFileNameWithoutExtension(path), string.Empty, path, "*_*_*", StorageOperationWorker.StorageOperation.Attach))
            {
                string messages = TestEnvironment.Run(worker);
                Assert.True(worker.Succeeded, messages);
                Container.LoadStorage(worker.Storage);
                return worker.Storage;
            }
        }

        /// <summary>Closes a system and opens its file again.</summary>
        public static DataStorage Reopen(DataStorage storage)
        {
            TestEnvironment.Facade.SelectedElement = null;
            Container.RemoveStorage(storage);
            return Reopen(storage.Path);
        }

        public static void Select(IElement element)
        {
            TestEnvironment.Facade.SelectedElement = TestEnvironment.Facade.CreateProxy(element);
        }

        public DataBay AddBay(string substation, string voltageLevel, string bay)
        {
            DataSubStation station = new DataSubStation(-1, substation, string.Empty, Storage);
            Container.Insert(station, Storage);
            DataVoltageLevel level = new DataVoltageLevel(-1, voltageLevel, string.Empty, station);
            Container.Insert(level, station);
            DataBay dataBay = new DataBay(-1, bay, string.Empty, level);
            Container.Insert(dataBay, level);
            return dataBay;
        }

        /// <summary>An IEC 103 relay of the data model in Iec103/ (series PK 431, model 601).</summary>
        public DataDevice AddIec103Device(IElement parent, string name)
        {
            DataDevice device = new DataDevice(-1, (int)ProtocolTypeEnum.Iec103, name, string.Empty, "PK 431", "601", "601", string.Empty, "/", string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, parent);
            Select(parent);
            // The explorer makes the new device's proxy as it shows it; the worker then marks it
            // validated (supported type and model).
            TestEnvironment.Facade.CreateProxy(device);
            using (DeviceOperationWorker worker = new DeviceOperationWorker(TestEnvironment.Facade, device, null, DeviceOperationWorker.DeviceOperation.AddDevice))
            {
                string messages = TestEnvironment.Run(worker);
                Assert.True(worker.Succeeded, messages);
            }
            CreateProxies(device);
            return device;
        }

        /// <summary>
        /// Adds a copy of a settings file of Iec103/ to the device's settings folder, as Add
        /// existing file does (the add-existing-file worker).
        /// </summary>
        public static DataFile AddSettingsFile(DataDevice device, string name)
        {
            IFileFolderProxy folder = (IFileFolderProxy)TestEnvironment.Facade.CreateProxy(SettingsFolder(device));
            using (var worker = FileOperationWorkerFactory.GetAddExistingFileWorker(TestEnvironment.Facade, TestEnvironment.Files, folder, Path.Combine(TestEnvironment.Iec103Folder, name)))
            {
                string messages = TestEnvironment.Run(worker);
                Assert.True(worker.Succeeded, messages);
                foreach (IDatabaseElement element in worker.ResultElements)
                    Container.Insert(element, folder.TypedData);
            }
            CreateProxies(folder.TypedData);
            return folder.TypedData.Elements.OfType<DataFile>().Single(f => f.Name == name);
        }

        /// <summary>The proxies of the element and those below it, as the explorer's tree makes them.</summary>
        public static void CreateProxies(IElement element)
        {
            TestEnvironment.Facade.CreateProxy(element);
            foreach (IElement child in element.Elements)
                CreateProxies(child);
        }

        public static DataFileFolder SettingsFolder(DataDevice device)
        {
            return device.GetAllChildrenByType<DataFileFolder>().First(f => f.FolderTypeId == (int)FileFolderEnum.Setting);
        }

        public void Dispose()
        {
            TestEnvironment.Facade.SelectedElement = null;
            foreach (DataStorage storage in Container.Container.Elements.OfType<DataStorage>().ToList())
                Container.RemoveStorage(storage);
        }
    }
}
