using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library.Container;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Infrastructure;

[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]

namespace ConnectionModule.Tests
{
    /// <summary>
    /// The shell services the modules and panels get injected, registered once (the registry keeps
    /// the first registration); Mono writes the event log into a local folder. The main menu strip
    /// is the one the panels put their shortcuts in.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly ExtensionSiteManager Sites = new ExtensionSiteManager();
        public static readonly RecordingContainer Container = new RecordingContainer();
        public static readonly DataFacade Facade = new DataFacade { MainContainer = Container };
        public static readonly ConnectionsManager Connections = new ConnectionsManager();
        public static readonly MenuStrip MainMenu = new MenuStrip();
        public static readonly ApplicationController Controller = new ApplicationController();

        static TestEnvironment()
        {
            if (Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") == null)
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + NewTempFolder());
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            MainMenu.Items.Add(new ToolStripMenuItem { Name = "mViewTSMI" });
            MainMenu.Items.Add(new ToolStripMenuItem { Name = "mOptionsTSMI" });
            Sites.RegisterSite(KnownExtensionSites.MainMenuStrip, MainMenu);
            ServicesManager.RegisterService(typeof(IApplicationController), Controller);
            ServicesManager.RegisterService(typeof(IExtensionSiteManager), Sites);
            ServicesManager.RegisterService(typeof(IDataFacade), Facade);
            ServicesManager.RegisterService(typeof(IConnectionsManager), Connections);
            ServicesManager.RegisterService(typeof(IFilesManager), new FilesManager());
        }

        public static void Init()
        {
        }

        public static string NewTempFolder()
        {
            string path = Path.Combine(Path.GetTempPath(), "ConnectionModuleTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }

        /// <summary>
        /// Runs body (which opens a modal dialog) while a timer created on this thread hands the
        /// first open modal form of type T to answer; a dialog still open three seconds later is
        /// closed, so no test waits forever. Returns whether answer ran.
        /// </summary>
        public static bool WithModal<T>(Action<T> answer, Action body) where T : Form
        {
            bool answered = false;
            Exception failure = null;
            int ticks = 0;
            using (Timer timer = new Timer { Interval = 100 })
            {
                timer.Tick += (sender, e) =>
                {
                    ticks++;
                    T form = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
                    if (form != null && !answered)
                    {
                        answered = true;
                        try
                        {
                            answer(form);
                        }
                        catch (Exception exception)
                        {
                            failure = exception;
                        }
                        finally
                        {
                            if (form.Visible)
                                form.Close();
                        }
                    }
                    if (ticks >= 30)
                    {
                        foreach (Form open in Application.OpenForms.Cast<Form>().Where(f => f.Modal).ToList())
                            open.Close();
                    }
                };
                timer.Start();
                try
                {
                    body();
                }
                finally
                {
                    timer.Stop();
                }
            }
            if (failure != null)
                throw new Exception("the dialog answer failed", failure);
            return answered;
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).First();
        }
    }

    /// <summary>Container double: records default changes and inserts (no storage database here).</summary>
    internal class RecordingContainer : IContainerFacade
    {
        public readonly List<KeyValuePair<IElement, IElement>> DefaultChanges = new List<KeyValuePair<IElement, IElement>>();
        public readonly List<IDatabaseElement> Inserted = new List<IDatabaseElement>();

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
        public void Insert(IDatabaseElement element, IElement parent) { Inserted.Add(element); }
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
