using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Forms.StartPage;
using Studio.Infrastructure;
using Studio.View.Module.Systems;
using Studio.View.Panel.Startup;
using GeneralModule.Tests;
using Xunit;

namespace SystemsModule.Tests
{
    public class StartPageTests
    {
        [Fact]
        public void StartPage_ListsTheRecentSystemsNewestFirst()
        {
            TestEnvironment.Init();
            string folder = Path.Combine(Path.GetTempPath(), "SystemsModuleTests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            MRUSystems.Instance.Clear();
            try
            {
                PanelModule module = new PanelModule();
                using (DocumentStartup page = module.TypedPanel)
                {
                    page.Show();
                    Application.DoEvents();
                    FlowLayoutPanel list = (FlowLayoutPanel)page.Controls.Find("mRecentSystemsFlowLayoutPanel", true)[0];
                    Assert.DoesNotContain(list.Controls.Cast<Control>(), c => c is LinkLabel);

                    // the list follows the recent systems as they are opened
                    MRUSystems.Instance.Add(System.IO.Path.Combine(folder, "North.ssd"));
                    MRUSystems.Instance.Add(System.IO.Path.Combine(folder, "South.ssd"));
                    Application.DoEvents();

                    Assert.Equal(new[] { "South", "North" }, list.Controls.OfType<LinkLabel>().Select(l => l.Text).ToArray());
                }
            }
            finally
            {
                MRUSystems.Instance.Clear();
                System.IO.Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void StartPage_QuickConnectAndScanNetworkOpenTheSystemsModulesSelectSystemDialog()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Module.Systems.ViewModule();
            List<string> instructions = new List<string>();
            try
            {
                Assert.True(module.Install());
                object presenter = typeof(StartPageForm).GetField("mPresenter", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(StartPageForm.Instance);

                // each link's dialog is read and cancelled from this thread
                using (Timer closer = new Timer { Interval = 50 })
                {
                    closer.Tick += (s, e) =>
                    {
                        foreach (CreateOpenSystemDialog dialog in Application.OpenForms.OfType<CreateOpenSystemDialog>().Where(d => d.Visible).ToList())
                        {
                            instructions.Add(dialog.Controls.Find("mLabelInstruction", true).Single().Text);
                            dialog.Close();
                        }
                    };
                    closer.Start();
                    presenter.GetType().GetMethod("OnQuickConnectClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(presenter, null);
                    presenter.GetType().GetMethod("OnScanNetworkClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(presenter, null);
                }

                Assert.Equal(new[] { LanguageResources.GetString("PleaseSelectSystemForQuickConnect") + ":", LanguageResources.GetString("SelectSystemForScanNetwork") + ":" }, instructions);
            }
            finally
            {
                module.Uninstall();
                TestEnvironment.Sites.UnregisterSite(KnownExtensionSites.StartPageMainMenuStrip);
            }
        }
    }
}
