using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using Studio.View.Module.Document.MenuTextDocument;
using Studio.View.Module.Document.MenuTextDocument.Controls;
using Studio.View.Module.Document.MenuTextDocument.Model;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using System.Collections.ObjectModel;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Library;
using System.Windows.Forms;
using System.Collections.Generic;

namespace Studio.View.Module.Courier.Documents.MenuText
{
    /// <summary>
    /// Courier menu text document.
    /// </summary>
    public class CourierMenuTextDocument : AbstractMenuTextDocument
    {
        /// <summary>
        /// The reference column.
        /// </summary>
        private TreeColumn referenceColumn;

        /// <summary>
        /// The target column.
        /// </summary>
        private TreeColumn targetColumn;

        /// <summary>
        /// Reference node control.
        /// </summary>
        private NodeTextBox referenceNodeControl;

        /// <summary>
        /// The target node control.
        /// </summary>
        private MenuTextNodeTextBox targetNodeControl;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="CourierMenuTextDocument"/> class.
        /// </summary>
        public CourierMenuTextDocument()
            : base(new MenuTextDocumentModel())
        {
            // The model passed to the base constructor is built before InitializeComponent runs.
            InitializeComponent();
        }

        /// <summary>
        /// Creates the presenter.
        /// </summary>
        /// <returns>The new <see cref="MenuTextDocumentPresenter"/> instance.</returns>
        protected override MenuTextDocumentPresenter CreatePresenter()
        {
            return new CourierMenuTextDocumentPresenter(this);
        }

        /// <summary>
        /// Adds the columns.
        /// </summary>
        /// <param name="columns">The column collection.</param>
        protected override void AddColumns(Collection<TreeColumn> columns)
        {
            // The columns are stored in fields because AddNodeControls binds to them and
            // ChangeLanguage sets their captions, so this must run before both.
            referenceColumn = new TreeColumn();
            referenceColumn.Width = 300;
            referenceColumn.Sortable = true;
            referenceColumn.SortOrderChanged += OnColumnSortOrderChanged;

            targetColumn = new TreeColumn();
            targetColumn.Width = 300;
            targetColumn.Sortable = true;
            targetColumn.SortOrderChanged += OnColumnSortOrderChanged;

            columns.Add(referenceColumn);
            columns.Add(targetColumn);
        }

        /// <summary>
        /// Adds the node controls.
        /// </summary>
        /// <param name="controls">The control collection.</param>
        protected override void AddNodeControls(Collection<NodeControl> controls)
        {
            referenceNodeControl = new NodeTextBox();
            // The reference column shows the item Name, which is read-only; only the target Value
            // can be edited, by double click.
            referenceNodeControl.DataPropertyName = "Name";
            referenceNodeControl.ParentColumn = this.referenceColumn;
            referenceNodeControl.EditEnabled = false;

            targetNodeControl = new MenuTextNodeTextBox();
            targetNodeControl.DataPropertyName = "Value";
            targetNodeControl.ParentColumn = this.targetColumn;
            targetNodeControl.EditEnabled = true;
            targetNodeControl.EditOnDlbClick = true;

            controls.Add(referenceNodeControl);
            controls.Add(targetNodeControl);
        }

        /// <summary>
        /// Changes the language.
        /// </summary>
        /// <param name="rm">The resource manager.</param>
        public override void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            // A null resource manager leaves both the base captions and the column captions
            // unchanged.
            if (rm == null)
                return;

            base.ChangeLanguage(rm);

            // Assumes AddColumns has already run; otherwise these fields are still null.
            referenceColumn.Text = rm.GetString("Reference");
            targetColumn.Text = rm.GetString("Target");
        }

        /// <summary>
        /// Called when [set file proxy].
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        protected override void OnSetFileProxy(IFileProxy proxy)
        {
            try
            {
                int protocolType = proxy.ProtocolType;
                // The menu text file is only set when the protocol's driver is supported and has a
                // manager; otherwise the presenter keeps its previous file.
                if (Presenter.DataFacade.IsDriverSupported((ProtocolTypeEnum)protocolType) && Presenter.DataFacade.Drivers.GetManager(protocolType) != null)
                {
                    ACourierMTEFile menuTextFile = new ACourierMTEFile();
                    menuTextFile.FilePath = Path.GetDirectoryName(proxy.Path);
                    menuTextFile.FileName = Path.GetFileName(proxy.Path);
                    DataDevice device = proxy.TypedData.GetFirstParentByType<DataDevice>();
                    if (device != null)
                    {
                        menuTextFile.Type = device.Type;
                        menuTextFile.Model = device.Model;
                        menuTextFile.Issue = device.ModelIssue;
                        menuTextFile.Language = device.Language;
                    }
                    Presenter.MenuTextFile = menuTextFile;
                }
            }
            finally
            {
                // Runs in finally so the base still receives the proxy even if building the file
                // throws.
                base.OnSetFileProxy(proxy);
            }
        }

        /// <summary>
        /// Searches the specified nodes collection.
        /// </summary>
        /// <param name="nodesCollection">The nodes collection.</param>
        /// <param name="searchedText">The searched text.</param>
        protected override void Search(IEnumerable<TreeNodeAdv> nodesCollection, string searchedText)
        {
            // Null or empty text leaves the previous search results and selection untouched.
            if (string.IsNullOrEmpty(searchedText))
                return;

            List<TreeNodeAdv> searchResults = new List<TreeNodeAdv>();
            foreach (TreeNodeAdv node in nodesCollection)
            {
                MenuTextDocumentItem menuItem = node.Tag as MenuTextDocumentItem;
                if (menuItem != null)
                {
                    // Only the item text is lowered, so a search term with capitals never matches;
                    // the caller is expected to pass lower-case text.
                    if (menuItem.Name.ToLower().Contains(searchedText) || menuItem.Value.ToLower().Contains(searchedText))
                        searchResults.Add(node);
                }
            }
            // Replaces the previous results with the new matches, in tree order, then moves to the
            // next one.
            this.searchResults = searchResults.ToArray();
            this.SelectNextResult();
        }

        #region Component Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            //
            // CourierMenuTextDocument
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(868, 284);
            this.Name = "CourierMenuTextDocument";
            this.Text = "CourierMenuTextDocument";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion Component Designer generated code
    }
}
