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
    /// a local folder, the data facade's container is the real one (the product's version), the
    /// files manager is the real one.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string EventLogFolder = Path.Combine(Path.GetTempPath(), "CourierModuleTests-eventlog-" + Guid.NewGuid().ToString("N"));
        public static readonly ExtensionSiteManager Sites = new ExtensionSiteManager();
        public static readonly DataFacade Facade = new DataFacade { MainContainer = new ContainerFacade { AppVersion = "5.1.0.0" } };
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
}
