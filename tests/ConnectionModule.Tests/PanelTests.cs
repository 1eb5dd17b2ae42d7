using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Melrovex.TLV.Tree;
using Studio.Data.Facade.FilesManagement;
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
                    KnownOptionsPages.PanelPrint, KnownOptionsPages.PanelEditors, KnownOptionsPages.PanelFileTypes, KnownOptionsPages.PanelDefaultConnectionOptions,
                    KnownOptionsPages.PanelPredefinedConnectionsOptions, KnownOptionsPages.PanelIEC103Options, KnownOptionsPages.PanelModules })
                {
                    Assert.True(options.Contains(page), page);
                }

                var optionsMenu = (ToolStripMenuItem)TestEnvironment.MainMenu.Items["mOptionsTSMI"];
                ToolStripItem preferences = optionsMenu.DropDownItems["mToolStripButtonOptions"];
                Assert.NotNull(preferences);

                Control first = (Control)options[KnownOptionsPages.PanelApplicationOptions];
                Control iec103 = (Control)options[KnownOptionsPages.PanelIEC103Options];
                bool firstShown = false, firstHidden = false, selectedShown = false;
                bool shown = TestEnvironment.WithModal<PanelOptions>(form =>
                {
                    firstShown = first.Visible;
                    TreeView tree = TestEnvironment.Find<TreeView>(form, "mCategoriesTreeView");
                    tree.SelectedNode = tree.Nodes["Protocols"].Nodes["IEC103"];
                    firstHidden = !first.Visible;
                    selectedShown = iec103.Visible;
                    TestEnvironment.Find<Button>(form, "mCancelButton").PerformClick();
                }, () => preferences.PerformClick());

                Assert.True(shown);
                Assert.True(firstShown);
                Assert.True(firstHidden);
                Assert.True(selectedShown);
                Assert.False(options.Visible);
            }
            finally
            {
                module.Uninstall();
            }
        }
    
        [Fact]
        public void FileTypesPage_ListsTheTypesByProtocol_AndItsEditDialogRenamesAndSavesAType()
        {
            TestEnvironment.Init();
            var files = (FilesManager)ServicesManager.Get<IFilesManager>();
            string folder = TestEnvironment.NewTempFolder();
            files.InstallFileType(".set", 1, "Settings");
            using (var form = new Form())
            {
                var page = new FileTypesOptionsPage(null);
                form.Controls.Add(page);
                // the protocol names the loaded drivers give (no driver is loaded here)
                typeof(FileTypesOptionsPage).GetField("mProtocols", BindingFlags.NonPublic | BindingFlags.Instance)
                    .SetValue(page, new Dictionary<string, int> { { "Courier", 1 } });
                form.Show();
                // the tree is built once the files manager has read its file types
                files.Initialize(folder);

                var tree = TestEnvironment.Find<TreeListView>(page, "mFilesListView");
                TreeNodeAdv protocol = tree.Root.Children.Single();
                protocol.Expand();
                TreeNodeAdv type = protocol.Children.Single();
                Assert.Equal("FileTypeItem", type.Tag.GetType().Name);

                tree.SelectedNode = type;
                bool answered = TestEnvironment.WithModal<Studio.View.Panel.Options.Dialogs.DialogFileTypeEdit>(dialog =>
                {
                    TestEnvironment.Find<TextBox>(dialog, "mTypeNameTextBox").Text = "Relay settings";
                    TestEnvironment.Find<Button>(dialog, "mButtonOk").PerformClick();
                }, () => TestEnvironment.Find<Button>(page, "mFilesEditButton").PerformClick());

                Assert.True(answered);
                Assert.Equal("Relay settings", files.Types.GetFileType(".set", 1).Name);
                Assert.Contains("Relay settings", File.ReadAllText(Directory.GetFiles(folder).Single()));
            }
        }

        [Fact]
        public void FileTypeEditDialog_CancelKeepsTheRelatedTypeFlags()
        {
            TestEnvironment.Init();
            var types = new FileTypesCollection();
            FileType settings = types.Add(1, "Settings", ".set");
            FileType logic = types.Add(1, "Logic", ".psl");
            settings.RelatedTypes.Add(new RelatedFileType(logic));

            using (var dialog = new Studio.View.Panel.Options.Dialogs.DialogFileTypeEdit(
                new Dictionary<string, int> { { "Courier", 1 } }, new FileEditorsCollection(), types, settings))
            {
                bool answered = TestEnvironment.WithModal<Studio.View.Panel.Options.Dialogs.DialogFileTypeEdit>(form =>
                {
                    TestEnvironment.Find<CheckedListBox>(form, "mRelTypesCheckedListBox").SelectedIndex = 0;
                    TestEnvironment.Find<CheckBox>(form, "mCBRequire").Checked = true;
                    TestEnvironment.Find<CheckBox>(form, "mCBDefault").Checked = true;
                    TestEnvironment.Find<Button>(form, "mButtonCancel").PerformClick();
                }, () => dialog.ShowDialog());

                Assert.True(answered);
            }

            Assert.False(settings.RelatedTypes.Single().IsRequired);
            Assert.False(settings.RelatedTypes.Single().IsDefault);
        }
    }
}
