using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Studio.Data.Library.File;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.Document.SettingsDocumentTasks;
using Studio.View.Module.Document.SettingsDocumentToolbars;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.View.Module.Document.SettingsDocumentWorkers.Enums;
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;
using Xunit;

namespace StudioModules.Tests
{
    /// <summary>
    /// Steps of the settings editor and the comparison, run on their own classes: the compared
    /// rows, the check before a settings file is read, and the question on closing a changed file.
    /// </summary>
    public class DocumentTasksTests
    {
        private static ExternalFileProxy ExternalFile(string path)
        {
            return new ExternalFileProxy(new DataFile(-1, Path.GetFileName(path), null)) { ExternalPath = path };
        }

        [Fact]
        public void Compare_ASettingWithAValueInOneFileOnly_IsAConflict()
        {
            CompareInfoCollection rows = new CompareInfoCollection();
            rows.SetItem(CompareInfoCollection.Side.FileLeft, 10, 2, "MAIN", "Trip delay", new List<string>(), true, true, true, "Float", string.Empty);
            rows.SetItem(CompareInfoCollection.Side.FileRight, 10, 2, "MAIN", "Trip delay", new List<string> { "0.50 s" }, true, true, true, "Float", string.Empty);

            Assert.True(rows.Single().IsConflict);
        }

        [Fact]
        public void SettingsFileCheck_RefusesAFileThatIsNotOnDisk()
        {
            TestEnvironment.Init();
            string path = Path.Combine(TestEnvironment.NewTempFolder(), "Feeder A.k3v");
            WorkerReadError error = WorkerReadError.None;

            bool passed = new SettingsFileValidator(null, ExternalFile(path), TestEnvironment.Facade).Check(ref error);

            Assert.False(passed);
            Assert.Equal(WorkerReadError.FileNotExists, error);
        }

        [Fact]
        public void ClosingAChangedExternalFile_EnterKeepsItOpen()
        {
            TestEnvironment.Init();
            bool closes = true;
            // Enter clicks the button that has the focus.
            ModalDialogs.WithModalAnswer(form => (form.ActiveControl as Button)?.PerformClick(),
                () => closes = new SettingsDocumentAskToSaveExternal().TrySave(ExternalFile("/tmp/Feeder A.k3v")));

            Assert.False(closes);
        }

        private class BarePresenter : SettingsDocumentPresenter
        {
            public BarePresenter() : base(null, new SettingsDocumentModel(new Studio.View.Module.Documents.SettingsDocumentFormatters.SettingsDocumentFormatter()),
                new Studio.View.Module.Document.SettingsDocumentClipboards.SettingsDocumentClipboard(), null) { }
        }

        [Fact]
        public void SelectionCleared_DisablesCopy()
        {
            TestEnvironment.Init();
            var presenter = new BarePresenter { FileProxy = ExternalFile("/tmp/Feeder A.k3v") };
            var common = new SettingsDocumentCommonEvents(presenter);
            var tree = new SettingsDocumentTreeListView();
            tree.ToolStrip = new SettingsDocumentToolbar(new SettingsDocumentToolbarEvents(presenter, common), presenter.SettingsDocumentModel.Filters);
            // as a row selected before left it
            tree.ToolStrip.SetCopyEnabled(true);

            new SettingsDocumentTreeListViewEvents(presenter, common).OnSelectionChanged(tree, System.EventArgs.Empty);

            var copy = (ToolStripButton)typeof(SettingsDocumentToolbar).GetField("mTSBCopy", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(tree.ToolStrip);
            Assert.False(copy.Enabled);
        }
    }
}
