using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.View.Library.Panel;
using Xunit;

namespace View.Tests
{
    public class PanelsManagerTests
    {
        [Fact]
        public void PanelsManager_LoadsThePanelLibrariesOfItsListAndInstallsTheirModules()
        {
            TestEnvironment.Init();
            string folder = TestEnvironment.NewTempFolder();
            try
            {
                // the list names the panel libraries of the output folder (the test's own here:
                // Application.StartupPath is the test host's folder)
                string output = System.AppDomain.CurrentDomain.BaseDirectory;
                File.WriteAllText(Path.Combine(folder, "studio_op.xml"),
                    "<?xml version=\"1.0\"?><ArrayOfModuleInfo>" +
                    "<ModuleInfo><LoadAtStartup>true</LoadAtStartup><AssemblyFile>" + Path.Combine(output, "Studio.View.Panel.Search.dll") + "</AssemblyFile></ModuleInfo>" +
                    "<ModuleInfo><LoadAtStartup>true</LoadAtStartup><AssemblyFile>" + Path.Combine(output, "Studio.View.Panel.Log.dll") + "</AssemblyFile></ModuleInfo>" +
                    "</ArrayOfModuleInfo>");
                PanelsManager manager = PanelsManager.Instance;
                manager.ConfigurationFilePath = folder;

                manager.LoadConfiguration();

                ModuleInfo[] modules = manager.GetModules();
                Assert.Equal(2, modules.Length);
                foreach (ModuleInfo info in modules)
                    Assert.NotNull(manager.GetModuleInstance(info));
                manager.Panels.InitializePanels();
                manager.Panels.InstallPanels();

                IPanelViewModule search = manager.GetModuleLoadedInstance("SearchPanelModule");
                IPanelViewModule log = manager.GetModuleLoadedInstance("LogPanelModule");
                Assert.True(search.Installed);
                Assert.True(log.Installed);
                Assert.Same(search.Panel, TestEnvironment.Sites[KnownExtensionSites.PanelSearchResults]);
                Assert.Same(log.Panel, TestEnvironment.Sites[KnownExtensionSites.PanelLog]);
                Assert.Same(search, manager.Panels[search.Panel.GetType().ToString()]);

                manager.Panels.UninstallPanels();
                Assert.False(log.Installed);
                Assert.Null(TestEnvironment.Sites[KnownExtensionSites.PanelLog]);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
