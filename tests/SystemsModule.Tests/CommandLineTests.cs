using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Xunit;

namespace SystemsModule.Tests
{
    public class CommandLineTests
    {
        /// <summary>
        /// A system named on the program's command line with its full path, as a file association
        /// hands it: this project's exe (Main, below) is started with the path and reports the
        /// systems the Systems module has opened once the data facade is up (their loading
        /// follows once the explorer shows them).
        /// </summary>
        [Fact]
        public void SystemGivenWithItsFullPathOnTheCommandLine_IsOpenedOnceTheDataFacadeIsUp()
        {
            string path;
            using (SystemFixture system = new SystemFixture())
                path = system.Storage.Path;
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            var info = new ProcessStartInfo("mono", "\"" + Path.Combine(folder, "SystemsModule.Tests.exe") + "\" \"" + path + "\"")
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            info.EnvironmentVariables["XDG_CONFIG_HOME"] = TestEnvironment.NewTempFolder();
            using (Process process = Process.Start(info))
            {
                Task<string> read = process.StandardOutput.ReadToEndAsync();
                Assert.True(read.Wait(60000), "no report within 60 s");
                Assert.Equal("opened: Plant", read.Result.Trim());
            }
        }

        /// <summary>
        /// The child: the shell services of the tests with a main window for the module's
        /// dialogs, the Systems module installed in the File menus, then the drivers loaded as
        /// the main window loads them, which raises the data facade's Initialized.
        /// </summary>
        public static int Main()
        {
            TestEnvironment.Init();
            ((ApplicationController)ServicesManager.Get<IApplicationController>()).MainForm = new Form();
            TestEnvironment.Sites.RegisterSite(KnownExtensionSites.MainMenuStrip, ModuleTests.NewMenuWithFileMenu());
            TestEnvironment.Sites.RegisterSite(KnownExtensionSites.StartPageMainMenuStrip, ModuleTests.NewMenuWithFileMenu());
            new Studio.View.Module.Systems.ViewModule().Install();
            TestEnvironment.InitDrivers();
            Console.WriteLine("opened: " + string.Join(",", SystemFixture.Container.Container.Elements.OfType<DataStorage>().Select(s => s.Name)));
            Console.Out.Flush();
            Environment.Exit(0);
            return 0;
        }
    }
}
