using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.Security;
using Xunit;

// The modal-dialog answerer acts on every open form, so the test classes must not run side by side.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace StudioModules.Tests
{
    /// <summary>
    /// Process-wide set-up: Mono's event log goes to a local folder, and the services the modules
    /// get injected are registered once (the registry keeps the first registration). The password
    /// manager keeps its file in a temp folder.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly ApplicationController Controller = new ApplicationController();
        public static readonly string PasswordFolder = NewTempFolder();
        public static readonly PasswordManager Passwords = new PasswordManager(new FilePasswordProvider(PasswordFolder));
        public static readonly Studio.Data.Facade.DataFacade Facade = new Studio.Data.Facade.DataFacade { MainContainer = new Studio.Data.Library.Container.ContainerFacade() };

        static TestEnvironment()
        {
            if (Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE") == null)
                Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" + NewTempFolder());
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            ServicesManager.RegisterService(typeof(IApplicationController), Controller);
            ServicesManager.RegisterService(typeof(IExtensionSiteManager), new ExtensionSiteManager());
            ServicesManager.RegisterService(typeof(IPasswordManager), Passwords);
            ServicesManager.RegisterService(typeof(Studio.Data.Facade.IDataFacade), Facade);
            Studio.Settings.Properties.Settings.Default.ShowDisclaimer = false;
            ServicesManager.RegisterService(typeof(Studio.Data.Facade.FilesManagement.IFilesManager), new Studio.Data.Facade.FilesManagement.FilesManager());
            // the program's connections manager, with the default connections beside the program
            Connections.Initialize("5.1.0.0");
            ServicesManager.RegisterService(typeof(Studio.Data.Facade.Connection.IConnectionsManager), Connections);
            ServicesManager.RegisterService(typeof(Studio.Data.Facade.IInternalClipboard), new Studio.Data.Facade.InternalClipboard());
            ServicesManager.InjectService(Devices);
            ServicesManager.RegisterService(typeof(IDeviceConnectionManager), Devices);
        }

        public static readonly DeviceConnectionManager Devices = new DeviceConnectionManager();

        public static readonly Studio.Data.Facade.Connection.ConnectionsManager Connections = new Studio.Data.Facade.Connection.ConnectionsManager();

        private static bool sDriversInitialized;

        /// <summary>
        /// Loads the drivers beside the tests as the shell does at start, once, with the IEC 103 data
        /// models of DataModels registered first.
        /// </summary>
        public static void InitDrivers()
        {
            if (sDriversInitialized)
                return;
            sDriversInitialized = true;
            DataModels.Register();
            Facade.Initialize(IntPtr.Zero, NewTempFolder());
        }

        public static void Init()
        {
        }

        public static string NewTempFolder()
        {
            string path = Path.Combine(Path.GetTempPath(), "StudioModulesTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(path);
            return path;
        }

        public static T FirstOf<T>(Control parent) where T : Control
        {
            foreach (Control child in parent.Controls)
            {
                T found = child as T ?? FirstOf<T>(child);
                if (found != null)
                    return found;
            }
            return null;
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).First();
        }
    }
}
