using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.MsgBox;
using Studio.View.Module.Document.MenuTextDocument.Model;
using WinFormsUI.Docking;

namespace Studio.View.Module.Document.MenuTextDocument
{
    /// <summary>
    /// Base of the protocols' menu text documents: a toolbar with a search box above a list of the
    /// menu texts. The protocol document adds its columns, node controls and toolbar items, and
    /// creates its presenter, which reads and writes the menu text file.
    /// </summary>
    public class AbstractMenuTextDocument : AbstractFileDocument, IMenuTextDocumentView, IInternalEditor
    {
        private readonly MenuTextDocumentModel mModel;
        private readonly ToolStrip mToolStrip = new ToolStrip();
        private readonly ToolStripTextBox mSearchTextBox = new ToolStripTextBox();
        private readonly ToolStripButton mSearchButton = new ToolStripButton();
        private readonly TreeListView mTreeListView = new TreeListView();
        private readonly Label mStateLabel = new Label { Dock = DockStyle.Bottom, AutoSize = false, Height = 20, Visible = false };
        private bool mIsStopedCheckingModification;
        private int mSearchIndex = -1;

        /// <summary>The nodes found by the last search, in tree order.</summary>
        protected TreeNodeAdv[] searchResults = new TreeNodeAdv[0];

        public AbstractMenuTextDocument(MenuTextDocumentModel model)
        {
            mModel = model;

            mSearchButton.Click += (sender, e) => OnSearch();
            mSearchTextBox.KeyDown += (sender, e) => { if (e.KeyCode == Keys.Enter) OnSearch(); };
            mToolStrip.Items.Add(mSearchTextBox);
            mToolStrip.Items.Add(mSearchButton);
            AddToolStripControls(mToolStrip.Items);

            mTreeListView.Dock = DockStyle.Fill;
            mTreeListView.UseColumns = true;
            AddColumns(mTreeListView.Columns);
            AddNodeControls(mTreeListView.NodeControls);
            mTreeListView.Model = mModel;

            Controls.Add(mTreeListView);
            Controls.Add(mStateLabel);
            Controls.Add(mToolStrip);

            Presenter = CreatePresenter();
            ChangeLanguage(LanguageResources.Manager);
        }

        public MenuTextDocumentPresenter Presenter { get; private set; }

        public TreeListView TreeListView
        {
            get { return mTreeListView; }
        }

        public IFileProxy FileProxy
        {
            get { return Presenter.FileProxy; }
            set
            {
                Presenter.FileProxy = value;
                OnSetFileProxy(value);
            }
        }

        protected virtual MenuTextDocumentPresenter CreatePresenter()
        {
            return new MenuTextDocumentPresenter(this);
        }

        protected virtual void AddColumns(Collection<TreeColumn> columns)
        {
        }

        protected virtual void AddNodeControls(Collection<NodeControl> controls)
        {
        }

        protected virtual void AddToolStripControls(ToolStripItemCollection toolStripItemCollection)
        {
        }

        public virtual void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
                return;
            mSearchButton.Text = rm.GetString("Search");
        }

        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            base.OnSetFileProxy(proxy);
            if (proxy != null)
                SetupDocumentTitle(proxy);
        }

        public void Show(DockPanel panel)
        {
            base.Show(panel);
        }

        public void LoadData(IFileProxy proxy)
        {
            FileProxy = proxy;
            Presenter.LoadData();
        }

        #region Search

        private void OnSearch()
        {
            mSearchIndex = -1;
            Search(mTreeListView.AllNodes, mSearchTextBox.Text.ToLower());
        }

        /// <summary>Finds the items whose name or value holds the text, and selects the first.</summary>
        protected virtual void Search(IEnumerable<TreeNodeAdv> nodesCollection, string searchedText)
        {
            if (string.IsNullOrEmpty(searchedText))
                return;

            List<TreeNodeAdv> results = new List<TreeNodeAdv>();
            foreach (TreeNodeAdv node in nodesCollection)
            {
                MenuTextDocumentItem item = node.Tag as MenuTextDocumentItem;
                if (item != null && ((item.Name ?? string.Empty).ToLower().Contains(searchedText) || (item.Value ?? string.Empty).ToLower().Contains(searchedText)))
                    results.Add(node);
            }
            searchResults = results.ToArray();
            SelectNextResult();
        }

        /// <summary>Selects the next found node, starting again after the last.</summary>
        protected void SelectNextResult()
        {
            if (searchResults == null || searchResults.Length == 0)
                return;
            mSearchIndex = (mSearchIndex + 1) % searchResults.Length;
            TreeNodeAdv node = searchResults[mSearchIndex];
            mTreeListView.SelectedNode = node;
            mTreeListView.EnsureVisible(node);
        }

        #endregion

        /// <summary>Sorts the items by the clicked column.</summary>
        protected void OnColumnSortOrderChanged(object sender, EventArgs e)
        {
            TreeColumn column = sender as TreeColumn;
            if (column == null)
                return;
            mModel.Sort(mTreeListView.Columns.IndexOf(column), (MenuTextDocumentModel.SortOrder)column.SortOrder);
            mModel.OnStructureChanged();
        }

        #region IMenuTextDocumentView Members

        public void UpdateData(List<MenuTextDocumentItem> data)
        {
            if (InvokeRequired)
            {
                Invoke(new Action<List<MenuTextDocumentItem>>(UpdateData), data);
                return;
            }
            mModel.SetItems(data);
        }

        public void RefreshTitle()
        {
            if (Presenter.FileProxy != null)
                SetupDocumentTitle(Presenter.FileProxy);
        }

        public void SetProgress(int current, int maximum)
        {
        }

        public void SetProgressMessage(string message)
        {
            SetViewState(false, message, false);
        }

        /// <summary>While disabled, the list and toolbar are locked and the message is shown below.</summary>
        public void SetViewState(bool enable, string message, bool theEnd)
        {
            if (InvokeRequired)
            {
                Invoke(new Action<bool, string, bool>(SetViewState), enable, message, theEnd);
                return;
            }
            mToolStrip.Enabled = enable;
            mTreeListView.Enabled = enable;
            mStateLabel.Text = message;
            mStateLabel.Visible = !enable || !string.IsNullOrEmpty(message) && !theEnd;
            EnableHourglass(!enable && !theEnd);
        }

        public void StopCheckingModification()
        {
            mIsStopedCheckingModification = true;
        }

        /// <summary>True when the document may close: nothing changed, or the user drops the changes.</summary>
        public bool CheckModification()
        {
            if (mIsStopedCheckingModification || !Modified)
                return true;

            Activate();
            string name = Presenter.FileProxy != null ? Presenter.FileProxy.Name : Text;
            return StudioMessageBox.Show(string.Format("{0} {1}. {2}", name, LanguageResources.GetString("WasModified"), LanguageResources.GetString("DoYouRealyWantCloseIt")),
                LanguageResources.GetString("Warning"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.OK;
        }

        public bool SaveModifications()
        {
            Presenter.SaveData();
            return true;
        }

        #endregion

        #region IPrintable Members

        public bool DataSelected
        {
            get { return mTreeListView.SelectedNode != null; }
        }

        /// <summary>Menu texts have no print layout.</summary>
        public System.Drawing.Printing.PrintDocument PrintDocument
        {
            get { return null; }
        }

        public bool CustomPrintEnable
        {
            get { return false; }
        }

        public void ShowCustomPrintDialog()
        {
        }

        public void ShowCustomPrintPreviewDialog()
        {
        }

        public void ShowCustomPageSetupDialog()
        {
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && Presenter != null)
            {
                Presenter.Close();
                Presenter = null;
            }
            base.Dispose(disposing);
        }
    }
}
