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

namespace ProtocolModules.Tests
{
    /// <summary>
    /// The shell services the modules get injected, registered once: Mono writes the event log into
    /// a local folder, and the data facade's container is the real one, with no storage; the files manager is the real one.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string EventLogFolder = Path.Combine(Path.GetTempPath(), "ProtocolModulesTests-eventlog-" + Guid.NewGuid().ToString("N"));
        public static readonly ExtensionSiteManager Sites = new ExtensionSiteManager();
        public static readonly DataFacade Facade = new DataFacade { MainContainer = new ContainerFacade() };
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
    }
}
