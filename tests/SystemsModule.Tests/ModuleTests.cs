using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.Settings.Properties;
using Studio.View.Module.Systems;
using Xunit;

namespace SystemsModule.Tests
{
    public class ModuleTests
    {
        [Fact]
        public void SystemsModule_InstallPutsTheSystemItemsIntoBothFileMenus_NewSystemAsksForTheNewSystemFile()
        {
            TestEnvironment.Init();
            MenuStrip mainMenu = NewMenuWithFileMenu();
            MenuStrip startPageMenu = NewMenuWithFileMenu();
            TestEnvironment.Sites.RegisterSite(KnownExtensionSites.MainMenuStrip, mainMenu);
            TestEnvironment.Sites.RegisterSite(KnownExtensionSites.StartPageMainMenuStrip, startPageMenu);
            var module = new Studio.View.Module.Systems.ViewModule();
            List<string> proposedPaths = new List<string>();
            try
            {
                Assert.True(module.Install());

                ToolStripItemCollection mainFile = ((ToolStripMenuItem)mainMenu.Items[0]).DropDownItems;
                ToolStripItemCollection startFile = ((ToolStripMenuItem)startPageMenu.Items[0]).DropDownItems;
                Assert.Equal("mNewSystemTSMI", mainFile[0].Name);
                Assert.Equal("mExitTSS", mainFile[mainFile.Count - 1].Name);
                Assert.Contains(mainFile.Cast<ToolStripItem>(), i => i.Name == "mConvertSettingsFiles");
                Assert.Contains(startFile.Cast<ToolStripItem>(), i => i.Name == "mOpenSystemTSMI");
                Assert.DoesNotContain(startFile.Cast<ToolStripItem>(), i => i.Name == "mConvertSettingsFiles");

                // each New system item opens the system dialog; it is cancelled from this thread
                using (Timer closer = new Timer { Interval = 50 })
                {
                    closer.Tick += (s, e) =>
                    {
                        foreach (StorageMaintainDialog dialog in Application.OpenForms.OfType<StorageMaintainDialog>().ToList())
                        {
                            proposedPaths.Add(dialog.StoragePath);
                            dialog.DialogResult = DialogResult.Cancel;
                        }
                    };
                    closer.Start();
                    mainFile[0].PerformClick();
                    startFile.Find("mNewSystemTSMI", false).Single().PerformClick();
                }

                Assert.Equal(2, proposedPaths.Count);
                Assert.All(proposedPaths, p => Assert.EndsWith("." + Settings.Default.FileExtenstionSystem, p));
            }
            finally
            {
                module.Uninstall();
                TestEnvironment.Sites.UnregisterSite(KnownExtensionSites.MainMenuStrip);
                TestEnvironment.Sites.UnregisterSite(KnownExtensionSites.StartPageMainMenuStrip);
            }
        }

        [Fact]
        public void NewSystemDialog_TheTypedNameGivesTheSystemFilesName()
        {
            string folder = TestEnvironment.NewTempFolder();
            using (StorageMaintainDialog dialog = new StorageMaintainDialog("NewSystem", "NewSystem", "NewSystem", string.Empty, System.IO.Path.Combine(folder, "NewSystem.s1s"), false))
            {
                dialog.StorageName = "Plant";
                Assert.Equal(System.IO.Path.Combine(folder, "Plant.s1s"), dialog.StoragePath);
            }
        }

        internal static MenuStrip NewMenuWithFileMenu()
        {
            ToolStripMenuItem file = new ToolStripMenuItem { Name = "mFileTSMI" };
            file.DropDownItems.Add(new ToolStripSeparator { Name = "mExitTSS" });
            MenuStrip menu = new MenuStrip();
            menu.Items.Add(file);
            return menu;
        }
    }
}
