using System.Linq;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.View.Module.General;
using Studio.View.Panel.Options;
using Studio.View.Panel.Options.Pages;
using Xunit;

namespace ConnectionModule.Tests
{
    /// <summary>
    /// The explorer and options panels the main window creates and installs.
    /// </summary>
    public class PanelTests
    {
        [Fact]
        public void ExplorerPanel_InstallRegistersTheExplorerSite_AndShowsLoadingUntilTheFacadeIsReady()
        {
            TestEnvironment.Init();
            var module = new Studio.View.Panel.Explorer.PanelModule();
            try
            {
                module.Initialize();
                Assert.True(module.Install());
                Assert.Same(module.Panel, TestEnvironment.Sites[KnownExtensionSites.PanelExplorer]);

                var explorer = module.TypedPanel;
                explorer.UpdateViewState();
                var info = TestEnvironment.Find<SplitContainer>(explorer, "mInfoSplitContainer");
                // not initialized: the progress panel, not the "open a system" panel
                Assert.False(info.Panel1Collapsed);
                Assert.True(info.Panel2Collapsed);

                explorer.SetViewState(ViewState.Information);
                Assert.True(info.Panel1Collapsed);
                Assert.False(info.Panel2Collapsed);
            }
            finally
            {
                module.Uninstall();
                // the program uninstalls its panels only on exit: the explorer's presenter stays subscribed to the
                // shared facade, where it would answer the selections of the later tests with no tree loaded
                var field = typeof(Studio.Data.Facade.DataFacade).GetField("SelectionChanged", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
                var handlers = (System.Delegate)field.GetValue(TestEnvironment.Facade);
                foreach (var handler in handlers?.GetInvocationList() ?? new System.Delegate[0])
                {
                    if (handler.Target is Studio.View.Panel.Explorer.PanelExplorerPresenter)
                        handlers = System.Delegate.Remove(handlers, handler);
                }
                field.SetValue(TestEnvironment.Facade, handlers);
            }
        }

        [Fact]
        public void OptionsPanel_PreferencesMenuShowsTheWindow_WithItsPagesByCategory()
        {
            TestEnvironment.Init();
            var module = new PanelModule();
            try
            {
                module.Initialize();
                Assert.True(module.Install());
                var options = (PanelOptions)TestEnvironment.Sites[KnownExtensionSites.PanelOptions];
                Assert.Same(module.Panel, options);
                foreach (string page in new[] { KnownOptionsPages.PanelApplicationOptions, KnownOptionsPages.PanelExplorer,
                    KnownOptionsPages.PanelPrint, KnownOptionsPages.PanelEditors, KnownOptionsPages.PanelDefaultConnectionOptions,
                    KnownOptionsPages.PanelPredefinedConnectionsOptions, KnownOptionsPages.PanelIEC103Options, KnownOptionsPages.PanelModules })
                {
                    Assert.True(options.Contains(page), page);
                }

                var optionsMenu = (ToolStripMenuItem)TestEnvironment.MainMenu.Items["mOptionsTSMI"];
                ToolStripItem preferences = optionsMenu.DropDownItems["mToolStripButtonOptions"];
                Assert.NotNull(preferences);

                IOptionsPage firstShown = null;
                IOptionsPage selected = null;
                bool selectedVisible = false;
                bool shown = TestEnvironment.WithModal<PanelOptions>(form =>
                {
                    firstShown = form.CurrentPage;
                    TreeView tree = TestEnvironment.Find<TreeView>(form, "mCategoriesTreeView");
                    tree.SelectedNode = tree.Nodes["Protocols"].Nodes["IEC103"];
                    selected = form.CurrentPage;
                    selectedVisible = ((Control)selected).Visible;
                    TestEnvironment.Find<Button>(form, "mCancelButton").PerformClick();
                }, () => preferences.PerformClick());

                Assert.True(shown);
                Assert.Same(options[KnownOptionsPages.PanelApplicationOptions], firstShown);
                Assert.Same(options[KnownOptionsPages.PanelIEC103Options], selected);
                Assert.True(selectedVisible);
                Assert.False(options.Visible);
            }
            finally
            {
                module.Uninstall();
            }
        }
    }
}
