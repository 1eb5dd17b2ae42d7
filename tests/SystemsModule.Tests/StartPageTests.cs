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
        public void StartPage_QuickConnectAndScanNetworkOpenTheSystemsModulesSelectSystemDialog_ItsNewSystemLinkAsksForTheSystem()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Module.Systems.ViewModule();
            List<string> instructions = new List<string>();
            bool newSystemAsked = false, selectDialogRunning = false;
            try
            {
                Assert.True(module.Install());
                object presenter = typeof(StartPageForm).GetField("mPresenter", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(StartPageForm.Instance);

                // Quick connect's dialog takes its New system link, whose dialog (cancelled) comes once
                // the select dialog has ended (else it would keep the program's windows disabled); Scan
                // network's dialog is closed
                using (Timer closer = new Timer { Interval = 50 })
                {
                    closer.Tick += (s, e) =>
                    {
                        foreach (CreateOpenSystemDialog dialog in Application.OpenForms.OfType<CreateOpenSystemDialog>().Where(d => d.Visible).ToList())
                        {
                            instructions.Add(dialog.Controls.Find("mLabelInstruction", true).Single().Text);
                            if (instructions.Count > 1)
                            {
                                dialog.Close();
                                continue;
                            }
                            Control newSystem = dialog.Controls.Find("mCreateSystemLC", true).Single();
                            dialog.BeginInvoke((Action)(() => typeof(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic | BindingFlags.Instance)
                                .Invoke(newSystem, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0) })));
                        }
                        foreach (StorageMaintainDialog dialog in Application.OpenForms.OfType<StorageMaintainDialog>().Where(d => d.Visible).ToList())
                        {
                            newSystemAsked = true;
                            selectDialogRunning = Application.OpenForms.OfType<CreateOpenSystemDialog>().Any();
                            dialog.DialogResult = DialogResult.Cancel;
                        }
                    };
                    closer.Start();
                    presenter.GetType().GetMethod("OnQuickConnectClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(presenter, null);
                    presenter.GetType().GetMethod("OnScanNetworkClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(presenter, null);
                }

                Assert.Equal(new[] { LanguageResources.GetString("PleaseSelectSystemForQuickConnect") + ":", LanguageResources.GetString("SelectSystemForScanNetwork") + ":" }, instructions);
                Assert.True(newSystemAsked);
                Assert.False(selectDialogRunning);
            }
            finally
            {
                module.Uninstall();
                TestEnvironment.Sites.UnregisterSite(KnownExtensionSites.StartPageMainMenuStrip);
            }
        }
    }
}
