using System;
using System.Collections.Generic;
using System.IO;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Infrastructure;
using Studio.View.Library.Classes;
using Studio.View.Module.Courier;

namespace CourierModule.Tests
{
    /// <summary>
    /// The shell services the modules get injected, registered once: Mono writes the event log into
    /// a local folder, the data facade's container is a recording double (no storage database here), the
    /// files manager is the real one.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string EventLogFolder = Path.Combine(Path.GetTempPath(), "CourierModuleTests-eventlog-" + Guid.NewGuid().ToString("N"));
        public static readonly ExtensionSiteManager Sites = new ExtensionSiteManager();
        public static readonly RecordingContainer Container = new RecordingContainer();
        public static readonly DataFacade Facade = new DataFacade { MainContainer = Container };
        public static readonly FilesManager Files = new FilesManager();

        static TestEnvironment()
        {
            if (Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") == null)
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + EventLogFolder);
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            ServicesManager.RegisterService(typeof(IApplicationController), new ApplicationController());
            ServicesManager.RegisterService(typeof(IExtensionSiteManager), Sites);
            ServicesManager.RegisterService(typeof(IDataFacade), Facade);
            ServicesManager.RegisterService(typeof(IFilesManager), Files);
        }

        public static void Init()
        {
        }

        private static bool sDriversLoaded;

        /// <summary>
        /// The facade loads the drivers found beside the program (the Courier driver among them), once.
        /// </summary>
        public static void LoadDrivers()
        {
            if (!sDriversLoaded)
            {
                Facade.Initialize(IntPtr.Zero, Path.GetTempPath());
                sDriversLoaded = true;
            }
        }

        private static InstalledModules sModules;

        /// <summary>
        /// The general and Courier modules, installed once as the program does (the Courier module's
        /// editors stay registered with the files manager for the process).
        /// </summary>
        public static InstalledModules InstallModules()
        {
            if (sModules == null)
            {
                var modules = new InstalledModules();
                ViewModulesCollection.Instance.Add(modules.General);
                modules.GeneralInstalled = modules.General.Install();
                modules.HelpersBefore = modules.General.NodeHelpers.Count;
                modules.ComparatorsBefore = Files.Comparators.Count;
                modules.CourierInstalled = modules.Courier.Install();
                sModules = modules;
            }
            return sModules;
        }
    }

    internal class InstalledModules
    {
        public readonly Studio.View.Module.General.ViewModule General = new Studio.View.Module.General.ViewModule();
        public readonly CourierViewModule Courier = new CourierViewModule();
        public bool GeneralInstalled;
        public bool CourierInstalled;
        public int HelpersBefore;
        public int ComparatorsBefore;
    }

    /// <summary>Container double: records inserts and default changes.</summary>
    internal class RecordingContainer : IContainerFacade
    {
        public readonly List<KeyValuePair<IElement, IElement>> Inserted = new List<KeyValuePair<IElement, IElement>>();
        public readonly List<KeyValuePair<IElement, IElement>> DefaultChanges = new List<KeyValuePair<IElement, IElement>>();

        public string AppVersion { get; set; }
        public DataContainer Container { get; } = new DataContainer();
        public string ValidationSchema { get; set; }
#pragma warning disable 67
        public event EventHandler<OperationEventArgs> ElementCopying;
        public event EventHandler<OperationEventArgs> ElementDeleted;
        public event EventHandler<OperationEventArgs> ElementDeleting;
        public event EventHandler<ElementExistsEventArgs> ElementExists;
        public event EventHandler<OperationEventArgs> ElementInserted;
        public event EventHandler<OperationEventArgs> ElementInserting;
        public event EventHandler<UpdateOperationEventArgs> ElementUpdated;
        public event EventHandler<UpdateOperationEventArgs> ElementUpdating;
        public event EventHandler<PasswordEventArgs> PasswordNeeded;
        public event EventHandler<OperationEventArgs> StorageCreated;
        public event EventHandler<OperationEventArgs> StorageLoaded;
        public event EventHandler<OperationEventArgs> StorageLoading;
        public event EventHandler<OperationEventArgs> StorageRemoved;
        public event EventHandler<OperationEventArgs> StorageUnloaded;
        public event EventHandler<OperationEventArgs> StorageUnloading;
#pragma warning restore 67
        public bool HasElementExistsHandler { get { return ElementExists != null; } }
        public DataStorage AttachStorage(string name, string description, string path, string password) { throw new NotSupportedException(); }
        public bool ChangeDefaultElement(IElement oldDefault, IElement newDefault) { DefaultChanges.Add(new KeyValuePair<IElement, IElement>(oldDefault, newDefault)); return true; }
        public IElement GetDefaultElement(IElement element) { throw new NotSupportedException(); }
        public IElement GetNextDefaultElement(IElement element) { throw new NotSupportedException(); }
        public void Clear() { }
        public bool Contains(IElement element) { return false; }
        public IElement Copy(IDatabaseElement element, IElement newParent) { throw new NotSupportedException(); }
        public DataStorage CreateStorage(string name, string description, string path, string password) { throw new NotSupportedException(); }
        public DataStorage CreateStorageDB(DataStorage storage) { throw new NotSupportedException(); }
        public void Delete(IElement element, bool removeFromDisk = true) { }
        public void DeleteStorage(DataStorage storage) { }
        public IElement FindByPath(string path) { return null; }
        public string GetFullPath(IElement element) { return null; }
        public void Insert(IDatabaseElement element, IElement parent) { Inserted.Add(new KeyValuePair<IElement, IElement>(element, parent)); }
        public void LoadStorage(DataStorage storage) { }
        public void LoginStorage(DataStorage storage, ACUser acuser) { }
        public IElement Move(IDatabaseElement element, IElement newParent) { throw new NotSupportedException(); }
        public void RaiseUpdateEvent(IElement element) { }
        public void RemoveStorage(DataStorage storage) { }
        public void UnloadStorage(DataStorage storage) { }
        public bool RenameStorage(DataStorage storage, string newLabel) { return false; }
        public void Update(IElement elementShadow, IElement element) { }
        public void UpdateAsync(IElement elementShadow, IElement element) { }
    }
}
