using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.Infrastructure.Sync;
using Xunit;

namespace Infrastructure.Tests
{
    /// <summary>
    /// A panel module as GenericModulesManager finds it in a module assembly: a type named PanelModule.
    /// </summary>
    public class PanelModule : IModule
    {
        public string Name { get { return "TestPanel"; } }
        public bool Installed { get; private set; }
        public bool Install() { return Installed = true; }
        public bool Uninstall() { Installed = false; return true; }
    }

    public class InfrastructureTests
    {
        public InfrastructureTests()
        {
            TestEnvironment.Init();
        }

        private class Presenter
        {
            public int Calls;
            public CommandEventArgs Args;

            [ServiceInjection(typeof(IApplicationController))]
            public IApplicationController ApplicationController { get; set; }

            [CommandHandler("InfrastructureTestsCommand")]
            public void OnCommand(object sender, CommandEventArgs e)
            {
                Calls++;
                Args = e;
            }
        }

        [Fact]
        public void Command_FromItsMenuItem_ReachesTheCommandHandlerUntilUnregistered()
        {
            Presenter presenter = new Presenter();
            CommandManager.RegisterHandlers(presenter);
            ToolStripMenuItem item = new ToolStripMenuItem("Test");
            CommandManager.GetCommand("InfrastructureTestsCommand").InvokerAdd(item);

            item.PerformClick();
            Assert.Equal(1, presenter.Calls);
            Assert.Equal("InfrastructureTestsCommand", presenter.Args.CommandName);

            CommandManager.UnregisterHandlers(presenter);
            item.PerformClick();
            Assert.Equal(1, presenter.Calls);
        }

        [Fact]
        public void ServicesManager_InjectsTheRegisteredServiceAndRejectsAWrongImplementation()
        {
            ApplicationController controller = new ApplicationController();
            ServicesManager.RegisterService(typeof(IApplicationController), controller);
            Presenter presenter = new Presenter();

            ServicesManager.InjectService(presenter);

            Assert.Same(ServicesManager.Get<IApplicationController>(), presenter.ApplicationController);
            Assert.Throws<ArgumentException>(() => ServicesManager.RegisterService(typeof(IExtensionSiteManager), controller));
        }

        [Fact]
        public void GenericModulesManager_ReadsItsModuleListAndCreatesThePanelModule()
        {
            string folder = TestEnvironment.NewTempFolder();
            try
            {
                string assembly = typeof(PanelModule).Assembly.Location;
                File.WriteAllText(Path.Combine(folder, "modules.xml"),
                    "<?xml version=\"1.0\"?><ArrayOfModuleInfo>" +
                    "<ModuleInfo><LoadAtStartup>true</LoadAtStartup><AssemblyFile>" + assembly + "</AssemblyFile></ModuleInfo>" +
                    "<ModuleInfo><LoadAtStartup>false</LoadAtStartup><AssemblyFile>Studio.View.Panel.Log.dll</AssemblyFile></ModuleInfo>" +
                    "</ArrayOfModuleInfo>");
                GenericModulesManager<IModule, ModuleInfo> manager = new GenericModulesManager<IModule, ModuleInfo>();
                manager.ConfigurationFilePath = folder;

                manager.LoadConfiguration();

                ModuleInfo[] modules = manager.GetModules();
                Assert.Equal(2, modules.Length);
                Assert.True(modules[0].LoadAtStartup);
                Assert.False(modules[1].LoadAtStartup);
                Assert.True(manager.ContainsModule("Studio.View.Panel.Log.dll"));
                IModule module = manager.GetModuleInstance(modules[0]);
                Assert.IsType<PanelModule>(module);
                Assert.Same(module, manager.GetModuleLoadedInstance("TestPanel"));
                Assert.Null(manager.GetModuleInstance(modules[1]));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void GenericModulesManager_ReplacesAnUnreadableModuleListWithTheDefaults()
        {
            string folder = TestEnvironment.NewTempFolder();
            try
            {
                string file = Path.Combine(folder, "modules.xml");
                File.WriteAllText(file, "not xml");
                GenericModulesManager<IModule, ModuleInfo> manager = new GenericModulesManager<IModule, ModuleInfo>();
                manager.ConfigurationFilePath = folder;

                manager.LoadConfiguration();

                Assert.Empty(manager.GetModules());
                Assert.Contains("ArrayOfModuleInfo", File.ReadAllText(file));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        private class InstanceCounter : AppSync
        {
            public bool Count(ref int used, string mutex, string semaphore)
            {
                return CountUsedSemaphores(ref used, mutex, semaphore, Limits.S1SInstancesPerMachine);
            }
        }

        [Fact]
        public void SyncObjects_SingletonMutexAndInstanceCount()
        {
            string name = "InfrastructureTests-" + Guid.NewGuid().ToString("N");
            using (Mutex first = SyncServices.CreateSingletonMutex(name + "-single"))
            {
                Assert.NotNull(first);
                Assert.True(SyncServices.IsMutextExist(name + "-single"));
                Assert.Null(SyncServices.CreateSingletonMutex(name + "-single"));
            }

            // one running instance holds one count of the machine-wide semaphore
            Semaphore instance = SyncServices.OpenOrCreateSemaphore(name + "-sem", Limits.S1SInstancesPerMachine);
            Assert.True(instance.WaitOne(0));
            int used = 0;
            Assert.True(new InstanceCounter().Count(ref used, name + "-mtx", name + "-sem"));
            Assert.Equal(1, used);
            Assert.True(SyncServices.IsSemaphoreExists(name + "-sem"));
            instance.Release();
            instance.Close();
        }
    }
}
