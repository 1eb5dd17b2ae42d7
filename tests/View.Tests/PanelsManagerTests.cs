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
                // the panel libraries sit in the output folder, as in the install layout
                Assert.True(File.Exists(Path.Combine(Application.StartupPath, "Studio.View.Panel.Log.dll")), Application.StartupPath);
                PanelsManager manager = PanelsManager.Instance;
                manager.ConfigurationFilePath = folder;

                // no studio_op.xml yet: the defaults are written, then every library found is listed
                manager.LoadConfiguration();

                Assert.True(File.Exists(Path.Combine(folder, "studio_op.xml")));
                ModuleInfo[] modules = manager.GetModules();
                Assert.True(modules.Single(m => m.AssemblyFile == "Studio.View.Panel.Search.dll").LoadAtStartup);
                Assert.False(modules.Single(m => m.AssemblyFile == "Studio.View.Panel.Log.dll").LoadAtStartup);

                foreach (ModuleInfo info in modules.Where(m => m.AssemblyFile != "Studio.View.Panel.Startup.dll"))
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
