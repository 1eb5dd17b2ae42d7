/*
 * Options page that shows file types in a tree, grouped under protocols, with their related
 * editors and related file types, and lets the user add, edit, delete or restore them. The tree
 * model is created only when the presenter's files manager raises Initialized. Until then mModel
 * is null and the operations return without doing anything. Each change goes through the files
 * manager's Types collection, is saved with Save, and is then passed to the model so the tree
 * shows it. Selection changes drive UpdateButtons, which enables the buttons and picks the context
 * menu for the selected node's type. Those menus live in a static collection that every page
 * instance refills with its own menu items.
 */
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Infrastructure;
using Studio.Settings;
using Studio.View.Library;
using Studio.View.Panel.Options.Dialogs;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Panel.Options.Pages
{
    public class FileTypesOptionsPage : AbstractOptionsPage, IView
    {
        /// <summary>
        /// Category path returned by GetOptionsCategory. The same static array is also the lock
        /// object in UpdatePage, so UpdateButtons calls made there are serialized across all
        /// instances of this page.
        /// </summary>
        private static readonly string[] OPTIONS_CATEGOTY = new string[] { "Editors", "FileTypes" };
        private static Font mTypeFont;
        private static Font mProtocolFont;

        /// <summary>
        /// Menu items that BuildContextMenu places into the shared context menus; UpdateStrings
        /// replaces these English texts with localized ones.
        /// </summary>
        ToolStripMenuItem mEditTypeMenuItem = new ToolStripMenuItem("Edit File Type");
        ToolStripMenuItem mRemoveTypeMenuItem = new ToolStripMenuItem("Delete File Type");
        ToolStripMenuItem mAddRelTypeMenuItem = new ToolStripMenuItem("Add Related Type");
        ToolStripMenuItem mAddRelEditorMenuItem = new ToolStripMenuItem("Add Related Editor");
        ToolStripMenuItem mRemoveRelTypeMenuItem = new ToolStripMenuItem("Delete Related Type");
        ToolStripMenuItem mRemoveRelEditorMenuItem = new ToolStripMenuItem("Delete Related Editor");

        /// <summary>
        /// Created in the constructor with this page as its view; it provides the files manager and
        /// data facade that every operation uses.
        /// </summary>
        private readonly FileTypesOptionsPagePresenter mPresenter;
        /// <summary>
        /// Tree model built in OnFilesManagerInitialized; it is null until then, and each operation
        /// that needs it returns early while it is null.
        /// </summary>
        private FileTypesModel mModel;

        /// <summary>
        /// Cache mapping protocol name to protocol type; it is filled on the first GetProtocols
        /// call and reused by both dialogs afterwards.
        /// </summary>
        private Dictionary<string, int> mProtocols;

        /// <summary>
        /// Get the context menu collection for all Nodes
        /// </summary>
        public static NodeContextMenuCollection NodeContextMenus
        {
            get
            {
                return mContextMenuCollection;
            }
        }
        /// <summary>
        /// Static, so all instances of the page share one strip per node type; each strip's Tag
        /// holds the int value of its NodeTypeEnum, and strips are looked up by that value.
        /// </summary>
        private static NodeContextMenuCollection mContextMenuCollection = new NodeContextMenuCollection();


        #region Controls

        private IContainer components;
        private FlowLayoutPanel mFilesFlowLayoutPanel;
        private Button mFilesAddButton;
        private Button mFilesEditButton;
        private Button mFilesRemoveButton;
        private Button mExpandAllButton;
        private Button mCollapseAllButton;
        private PictureBox mPictureBox;
        private Label mInfoLabel;
        private TableLayoutPanel mTableLayoutPanel;
        private Melrovex.TLV.Tree.TreeListView mFilesListView;
        private System.Windows.Forms.ImageList mFilesImageList;
        private TreeColumn mFileTypeTC;
        private TreeColumn mNameTC;
        private NodeIcon mIconNode;
        private CustomNodeTextBox mNameNode;
        private NodeTextBox mValueNode;
        private Button mResoreDefaultsButton;

        #endregion

        #region Constructors

        public FileTypesOptionsPage(IOptionsPagesManager manager)
            : base(manager)
        {
            // The controls must exist before BuildContextMenu and UpdateStrings touch them, and
            // before this.Font is read below.
            InitializeComponent();

            BuildContextMenu();
            UpdateStrings();

            // Bold and italic variants of the page font set by InitializeComponent; because the
            // fields are static, each newly constructed page replaces them.
            mTypeFont = new Font(this.Font, FontStyle.Bold);
            mProtocolFont = new Font(this.Font, FontStyle.Italic);

            mPresenter = new FileTypesOptionsPagePresenter(this);
            // The model cannot be built until the files manager signals Initialized, so
            // construction only subscribes here.
            mPresenter.FilesManager.Initialized += OnFilesManagerInitialized;

            // PagesManager may be null. When the editors page exists, changes to its editor
            // collection refresh this tree through ForceUpdate.
            if (PagesManager != null)
            {
                EditorsOptionsPage editorsOptionsPage = PagesManager[KnownOptionsPages.PanelEditors] as EditorsOptionsPage;

                if (editorsOptionsPage != null)
                {
                    editorsOptionsPage.EditorsCollectionChanged += OnEditorsCollectionChanged;
                }
            }

        }

        /// <summary>
        /// Ignored before the model exists; afterwards ForceUpdate refreshes the model.
        /// </summary>
        void OnEditorsCollectionChanged(object sender, EventArgs e)
        {
            if (mModel == null)
            {
                return;
            }

            mModel.ForceUpdate();
        }

        #endregion

        #region Event Handler
        /// <summary>
        /// Builds the model from the presenter and the protocol map and binds it to the tree. The
        /// protocols are collected here for the first time, so the data facade's drivers must be
        /// available when Initialized fires.
        /// </summary>
        void OnFilesManagerInitialized(object sender, EventArgs e)
        {
            mModel = new FileTypesModel(mPresenter, GetProtocols(mPresenter));
            mFilesListView.Model = mModel;
        }

        #region ToolBar Button Events
        void OnAddButtonClick(object sender, EventArgs e)
        {
            AddNode();
        }

        void OnEditButtonClick(object sender, EventArgs e)
        {
            EditNodes();

        }

        void OnDeleteButtonClick(object sender, EventArgs e)
        {
            DeleteNodes();

        }
        #endregion

        #region ListView Event Handler

        void OnFilesListViewSelectionChanged(object sender, EventArgs e)
        {
            UpdateButtons();
        }


        /// <summary>
        /// Only a left double click opens the edit dialog; EditFileType walks up from the clicked
        /// node to the file type that owns it.
        /// </summary>
        void OnFileListViewNodeMouseDoubleClick(object sender, TreeNodeAdvMouseEventArgs e)
        {
            if (e.MouseEventArgs.Button == System.Windows.Forms.MouseButtons.Left)
            {
                EditFileType(e.Node);
            }
        }
        #endregion

        #endregion

        /// <summary>
        /// Collects the protocols of general drivers only, and only once. A protocol type offered
        /// by several drivers keeps the name from the first driver that lists it. Example: if
        /// drivers A and B both offer type 3, there is one entry, named by A.
        /// </summary>
        private Dictionary<string, int> GetProtocols(FileTypesOptionsPagePresenter presenter)
        {
            if (mProtocols == null)
            {
                mProtocols = new Dictionary<string, int>();

                foreach (IDriverManager driverManager in mPresenter.DataFacade.Drivers)
                {
                    if (driverManager.GeneralDriver)
                    {
                        foreach (int protocolType in driverManager.ProtocolTypes)
                        {
                            if (!mProtocols.ContainsValue(protocolType))
                            {
                                mProtocols.Add(driverManager.GetProtocolName(protocolType), protocolType);
                            }
                        }
                    }
                }
            }
            return mProtocols;
        }

        #region Operations

        /// <summary>
        /// Nodes whose Tag is not a BaseItem are ignored; the removal itself is left to
        /// mModel.DeleteItem.
        /// </summary>
        private void DeleteNode(TreeNodeAdv node)
        {
            if (mModel == null)
            {
                return;
            }

            BaseItem item = node.Tag as BaseItem;
            if (item == null)
            {
                return;
            }

            mModel.DeleteItem(item);
        }

        /// <summary>
        /// Deletes every selected node after one confirmation whose default button is No, then
        /// saves.
        /// </summary>
        private void DeleteNodes()
        {
            if (mFilesListView.SelectedNodes.Count <= 0)
            {
                NoItemSelectedMsg();

                return;
            }

            if (StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    string.Format("{0}", LanguageResources.GetString("AreYouSureYouWantToDelete")),
                    LanguageResources.GetString("DeleteConfirmation"), MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.Yes)
            {
                return;
            }

            // The selection is copied first so the loop does not walk SelectedNodes while
            // deletions alter the tree.
            List<TreeNodeAdv> nodes = new List<TreeNodeAdv>(mFilesListView.SelectedNodes);
            nodes.ForEach(node =>
            {
                DeleteNode(node);
            });

            // Saved once after all deletions rather than once per node.
            mPresenter.FilesManager.Save();
        }

        /// <summary>
        /// Opens the edit dialog for the file type that owns node and applies the result. The
        /// changed type is taken out, updated, added back to Types and saved before the model is
        /// told.
        /// </summary>
        private void EditFileType(TreeNodeAdv node)
        {

            if (mModel == null)
            {
                return;
            }

            if (node == null)
            {
                return;
            }

            FileTypeItem item = null;
            BaseItem baseItem = node.Tag as BaseItem;
            // Walks up the parent chain so that a related editor or related type node edits its
            // owning file type; a node with no FileTypeItem at or above it ends the method.
            while (baseItem != null && item == null)
            {
                item = baseItem as FileTypeItem;
                baseItem = baseItem.Parent;
            }

            if (item == null)
            {
                return;
            }

            FileType fileType = item.Data;

            if (fileType == null)
            {
                return;
            }

            using (DialogFileTypeEdit dialog = new DialogFileTypeEdit(GetProtocols(mPresenter), mPresenter.FilesManager.Editors, mPresenter.FilesManager.Types, fileType))
            {
                // The editors to drop are gathered first so RelatedEditors is not changed while it
                // is being enumerated.
                List<IFileEditor> forRemove = new List<IFileEditor>();

                if (dialog.ShowDialog() != DialogResult.OK)
                {
                    return;
                }

                int protocolType = dialog.ProtocolType;

                string extension = dialog.Extension;

                string typeName = dialog.TypeName;

                // Makes the extension start with a dot: 'txt' becomes '.txt', '.txt' is kept, and
                // an empty entry becomes '.'.
                if (dialog.Extension.IndexOf('.') != 0)
                {
                    extension = string.Format(".{0}", dialog.Extension);
                }

                // The edit is accepted when protocol and extension are unchanged (only the name or
                // relations were edited), or when the new pair is not already taken. Otherwise the
                // existing-item warning is shown and nothing changes.
                if (((protocolType == fileType.ProtocolType)
                    && (extension == fileType.Extension))
                    || (!mPresenter.FilesManager.Types.Contains(extension, protocolType)))
                {
                    // Removal happens while the type still has its old protocol and extension; the
                    // type is added back at the Add below, after its fields are updated.
                    if (fileType.ProtocolType == protocolType)
                    {
                        mPresenter.FilesManager.Types.Remove(fileType);
                    }
                    else
                    {
                        mModel.DeleteItem(item);
                    }

                    fileType.Extension = extension;
                    fileType.Name = typeName;
                    fileType.ProtocolType = protocolType;

                    // Only external editors are replaced by the dialog's list, and non-external
                    // editors stay attached. Related types, by contrast, are replaced entirely.
                    foreach (IFileEditor old in fileType.RelatedEditors)
                    {
                        if (old is RelatedFileExternalEditor)
                        {
                            forRemove.Add(old);
                        }
                    }

                    foreach (IFileEditor editor in forRemove)
                    {
                        fileType.RelatedEditors.Remove(editor);
                    }

                    foreach (RelatedFileExternalEditor newEditor in dialog.RelatedEditors)
                    {
                        fileType.RelatedEditors.Add(newEditor);
                    }

                    fileType.RelatedTypes.Clear();
                    foreach (RelatedFileType type in dialog.RelatedTypes)
                    {
                        fileType.RelatedTypes.Add(type);
                    }


                    mPresenter.FilesManager.Types.Add(fileType);

                    mPresenter.FilesManager.Save();

                    // The model is updated last, after Save, so the tree reflects the saved state.
                    mModel.ModifyItem(item, false);
                }
                else
                {
                    ItemExistMsg();
                }
            }

        }


        /// <summary>
        /// Opens one edit dialog per selected node, one after another, and each dialog is applied
        /// or cancelled on its own.
        /// </summary>
        private void EditNodes()
        {
            if (mFilesListView.SelectedNodes.Count <= 0)
            {
                NoItemSelectedMsg();

                return;
            }

            List<TreeNodeAdv> nodes = new List<TreeNodeAdv>(mFilesListView.SelectedNodes);

            nodes.ForEach(node =>
            {
                EditFileType(node);
            });
        }

        /// <summary>
        /// Adds a new file type from the dialog. The extension is normalized as in EditFileType,
        /// and a protocol and extension pair that already exists is refused with a warning before
        /// anything is added.
        /// </summary>
        private void AddNode()
        {
            if (mModel == null)
            {
                return;
            }

            using (DialogFileTypeEdit dialog = new DialogFileTypeEdit(GetProtocols(mPresenter), mPresenter.FilesManager.Editors, mPresenter.FilesManager.Types))
            {
                if (dialog.ShowDialog() != DialogResult.OK)
                {
                    return;
                }

                int protocolType = dialog.ProtocolType;
                string extension = dialog.Extension;
                string typeName = dialog.TypeName;

                if (extension.IndexOf('.') != 0)
                {
                    extension = string.Format(".{0}", extension);
                }

                if (mPresenter.FilesManager.Types.Contains(extension, protocolType))
                {
                    ItemExistMsg();

                    return;
                }

                // Types.Add creates and registers the type and returns it, so related editors and
                // types are attached to the registered instance before saving.
                FileType super = mPresenter.FilesManager.Types.Add(protocolType, typeName, extension);

                foreach (RelatedFileExternalEditor editor in dialog.RelatedEditors)
                {
                    super.RelatedEditors.Add(editor);
                }

                foreach (RelatedFileType type in dialog.RelatedTypes)
                {
                    super.RelatedTypes.Add(type);
                }

                mPresenter.FilesManager.Save();

                mModel.AddItem(super);
            }

        }

        /// <summary>
        /// A file type is removable only when every related editor is external; one with no editors
        /// counts as removable, and null does not.
        /// </summary>
        private bool IsFileTypeRemovable(FileType fileType)
        {
            if (fileType == null)
            {
                return false;
            }

            bool flag = true;

            foreach (IFileEditor editor in fileType.RelatedEditors)
            {
                if (!(editor is RelatedFileExternalEditor))
                {
                    flag = false;
                    break;
                }
            }

            return flag;
        }

        /// <summary>
        /// Sets the button states and the tree's context menu from the selected node's type. Every
        /// case that sets buttons enables Add, and only a file type node enables Edit.
        /// </summary>
        private void UpdateButtons()
        {
            if (mFilesListView.SelectedNodes.Count <= 0)
            {
                mFilesAddButton.Enabled = true;
                mFilesEditButton.Enabled = false;
                mFilesRemoveButton.Enabled = false;

                mFilesListView.ContextMenu = null;
                mFilesListView.ContextMenuStrip = null;

                return;
            }

            // A selected node without a BaseItem tag only clears the menu; the buttons keep their
            // previous states.
            BaseItem baseItem = mFilesListView.SelectedNode.Tag as BaseItem;
            if (baseItem == null)
            {
                mFilesListView.ContextMenu = null;
                mFilesListView.ContextMenuStrip = null;

                return;
            }

            switch (baseItem.NodeType)
            {
                case NodeTypeEnum.ProtocolNode:
                    mFilesListView.ContextMenuStrip = baseItem.ContextMenuStrip;

                    mFilesAddButton.Enabled = true;
                    mFilesEditButton.Enabled = false;
                    mFilesRemoveButton.Enabled = false;
                    break;
                case NodeTypeEnum.FileTypeNode:
                    mFilesListView.ContextMenuStrip = baseItem.ContextMenuStrip;

                    mFilesAddButton.Enabled = true;
                    mFilesEditButton.Enabled = true;
                    mFilesRemoveButton.Enabled = IsFileTypeRemovable(baseItem.Tag as FileType);

                    // The Delete item in the file type menu is shown exactly when the Delete
                    // button is enabled.
                    mRemoveTypeMenuItem.Available = mFilesRemoveButton.Enabled;
                    break;
                case NodeTypeEnum.RelatedEditorsNode:
                    mFilesListView.ContextMenuStrip = baseItem.ContextMenuStrip;

                    mFilesAddButton.Enabled = true;
                    mFilesEditButton.Enabled = false;
                    mFilesRemoveButton.Enabled = false;
                    break;
                case NodeTypeEnum.RelatedEditorNode:
                    // Non-external editors get no context menu, so the remove item is offered only
                    // for external editors.
                    RelatedEditorItem relatedEditorItem = baseItem as RelatedEditorItem;

                    mFilesListView.ContextMenuStrip =
                        ((relatedEditorItem != null)
                        && relatedEditorItem.Data.IsExternal) ? baseItem.ContextMenuStrip : null;

                    mFilesAddButton.Enabled = true;
                    mFilesEditButton.Enabled = false;
                    mFilesRemoveButton.Enabled = false;
                    break;
                case NodeTypeEnum.RelatedFileTypesNode:
                    mFilesListView.ContextMenuStrip = baseItem.ContextMenuStrip;

                    mFilesAddButton.Enabled = true;
                    mFilesEditButton.Enabled = false;
                    mFilesRemoveButton.Enabled = false;
                    break;
                case NodeTypeEnum.RelatedFileTypeNode:
                    // Related types marked as required get no context menu, so only the others
                    // offer removal.
                    RelatedFileTypeItem relatedFileTypeItem = baseItem as RelatedFileTypeItem;

                    mFilesListView.ContextMenuStrip =
                        ((relatedFileTypeItem != null)
                        && (!relatedFileTypeItem.Data.IsRequired)) ? baseItem.ContextMenuStrip : null;

                    mFilesAddButton.Enabled = true;
                    mFilesEditButton.Enabled = false;
                    mFilesRemoveButton.Enabled = false;
                    break;
            }
        }


        private void NoItemSelectedMsg()
        {
            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    LanguageResources.GetString("ElementMustBeSelectedFirst"), LanguageResources.GetString("Options"),
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void ItemExistMsg()
        {
            StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    LanguageResources.GetString("ElementAlreadyExist"), LanguageResources.GetString("Warning"),
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        #endregion

        #region Helper
        /// <summary>
        /// Menu clicks are wired to the toolbar handlers: the add items open the edit dialog and
        /// the remove items delete the selected nodes. Then, for each node type, the shared strip
        /// is reused or created and filled with this instance's items, so the strips hold the items
        /// of the page constructed last. No strip is built for protocol nodes here.
        /// </summary>
        private void BuildContextMenu()
        {
            mAddRelTypeMenuItem.Click += OnEditButtonClick;
            mAddRelEditorMenuItem.Click += OnEditButtonClick;

            mEditTypeMenuItem.Click += OnEditButtonClick;

            mRemoveTypeMenuItem.Click += OnDeleteButtonClick;
            mRemoveRelTypeMenuItem.Click += OnDeleteButtonClick;
            mRemoveRelEditorMenuItem.Click += OnDeleteButtonClick;

            //FileTypeNode Menu
            ContextMenuStrip menuStrip = null;
            if (mContextMenuCollection.Contains((int)NodeTypeEnum.FileTypeNode))
            {
                menuStrip = mContextMenuCollection[(int)NodeTypeEnum.FileTypeNode];
            }
            else
            {
                menuStrip = new ContextMenuStrip();
                menuStrip.Tag = (int)NodeTypeEnum.FileTypeNode;

                mContextMenuCollection.Add(menuStrip);
            }

            // Cleared before adding because the strip may still hold items from an earlier page
            // instance.
            menuStrip.Items.Clear();
            menuStrip.Items.Add(mEditTypeMenuItem);
            menuStrip.Items.Add(mRemoveTypeMenuItem);

            //RelatedEditorsNode Menu
            menuStrip = null;
            if (mContextMenuCollection.Contains((int)NodeTypeEnum.RelatedEditorsNode))
            {
                menuStrip = mContextMenuCollection[(int)NodeTypeEnum.RelatedEditorsNode];
            }
            else
            {
                menuStrip = new ContextMenuStrip();
                menuStrip.Tag = (int)NodeTypeEnum.RelatedEditorsNode;

                mContextMenuCollection.Add(menuStrip);
            }

            menuStrip.Items.Clear();
            menuStrip.Items.Add(mAddRelEditorMenuItem);

            //RelatedEditorNode Menu
            menuStrip = null;
            if (mContextMenuCollection.Contains((int)NodeTypeEnum.RelatedEditorNode))
            {
                menuStrip = mContextMenuCollection[(int)NodeTypeEnum.RelatedEditorNode];
            }
            else
            {
                menuStrip = new ContextMenuStrip();
                menuStrip.Tag = (int)NodeTypeEnum.RelatedEditorNode;

                mContextMenuCollection.Add(menuStrip);
            }

            menuStrip.Items.Clear();
            menuStrip.Items.Add(mRemoveRelEditorMenuItem);

            //RelatedFileTypesNode Menu
            menuStrip = null;
            if (mContextMenuCollection.Contains((int)NodeTypeEnum.RelatedFileTypesNode))
            {
                menuStrip = mContextMenuCollection[(int)NodeTypeEnum.RelatedFileTypesNode];
            }
            else
            {
                menuStrip = new ContextMenuStrip();
                menuStrip.Tag = (int)NodeTypeEnum.RelatedFileTypesNode;

                mContextMenuCollection.Add(menuStrip);
            }

            menuStrip.Items.Clear();
            menuStrip.Items.Add(mAddRelTypeMenuItem);

            //RelatedFileTypeNode Menu
            menuStrip = null;
            if (mContextMenuCollection.Contains((int)NodeTypeEnum.RelatedFileTypeNode))
            {
                menuStrip = mContextMenuCollection[(int)NodeTypeEnum.RelatedFileTypeNode];
            }
            else
            {
                menuStrip = new ContextMenuStrip();
                menuStrip.Tag = (int)NodeTypeEnum.RelatedFileTypeNode;

                mContextMenuCollection.Add(menuStrip);
            }

            menuStrip.Items.Clear();
            menuStrip.Items.Add(mRemoveRelTypeMenuItem);
        }

        /// <summary>
        /// Pulls every visible text shown here from LanguageResources; it is called at construction
        /// and again from ChangeLanguage. An ellipsis is appended to the buttons that open a dialog
        /// or prompt.
        /// </summary>
        private void UpdateStrings()
        {
            mEditTypeMenuItem.Text = LanguageResources.GetString("EditFileType");
            mRemoveTypeMenuItem.Text = LanguageResources.GetString("RemoveFileType");
            mAddRelTypeMenuItem.Text = LanguageResources.GetString("AddRelatedType");
            mAddRelEditorMenuItem.Text = LanguageResources.GetString("AddRelatedEditor");
            mRemoveRelTypeMenuItem.Text = LanguageResources.GetString("RemoveRelatedType");
            mRemoveRelEditorMenuItem.Text = LanguageResources.GetString("RemoveRelatedEditor");

            mCollapseAllButton.Text = LanguageResources.GetString("CollapseAll");
            mExpandAllButton.Text = LanguageResources.GetString("ExpandAll");

            mFilesAddButton.Text = string.Format("{0}...", LanguageResources.GetString("AddFileType"));
            mFilesEditButton.Text = string.Format("{0}...", LanguageResources.GetString("Edit"));
            mFilesRemoveButton.Text = LanguageResources.GetString("Delete");

            mInfoLabel.Text = LanguageResources.GetString("HereYouCanMaintainFilesExtensionsAndAssociateEditorsWithFilesTypes");

            mFileTypeTC.Text = LanguageResources.GetString("FileType");
            mNameTC.Text = LanguageResources.GetString("Name");

            mResoreDefaultsButton.Text = string.Format("{0}...", LanguageResources.GetString("RestoreDefaults"));
        }
        #endregion


        #region IOptionsPage Members
        public override string[] GetOptionsCategory()
        {
            return OPTIONS_CATEGOTY;
        }

        /// <summary>
        /// May be called from another thread; in that case it re-runs itself on the tree's UI
        /// thread through Invoke and returns.
        /// </summary>
        public override void UpdatePage()
        {
            if (mFilesListView.InvokeRequired)
            {
                mFilesListView.Invoke(new MethodInvoker(UpdatePage));

                return;
            }

            lock (OPTIONS_CATEGOTY)
            {
                UpdateButtons();
            }
        }
        #endregion

        #region ILanguageChange Members

        public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            UpdateStrings();
        }

        #endregion

        #region OnButtonClick handler
        private void OnExpandAllButtonClick(object sender, EventArgs e)
        {
            mFilesListView.ExpandAll();
        }

        private void OnCollapseAllButtonClick(object sender, EventArgs e)
        {
            mFilesListView.CollapseAll();
        }
        #endregion

        /// <summary>
        /// After a Yes confirmation (the default is No), RepairTypes runs, the result is saved and
        /// the model is refreshed. Nothing happens before the model exists.
        /// </summary>
        private void mResoreDefaultsButton_Click(object sender, EventArgs e)
        {
            if (mModel == null)
            {
                return;
            }

            DialogResult result = StudioMessageBox.Show(LanguageResources.GetString("RestoreDefaultSettingsForThisPage"),
                                                LanguageResources.GetString("RestoreDefaults"),
                                                MessageBoxButtons.YesNo,
                                                MessageBoxIcon.Question,
                                                MessageBoxDefaultButton.Button2);

            if (result != DialogResult.Yes)
            {
                return;
            }

            // Save follows RepairTypes so the restored set is stored before the tree is refreshed.
            mPresenter.FilesManager.RepairTypes();

            mPresenter.FilesManager.Save();

            mModel.ForceUpdate();
        }

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components holds the image list created in InitializeComponent, so it is disposed
            // along with the page.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FileTypesOptionsPage));
            this.mFileTypeTC = new Melrovex.TLV.Tree.TreeColumn();
            this.mFilesFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mFilesAddButton = new System.Windows.Forms.Button();
            this.mFilesEditButton = new System.Windows.Forms.Button();
            this.mFilesRemoveButton = new System.Windows.Forms.Button();
            this.mExpandAllButton = new System.Windows.Forms.Button();
            this.mCollapseAllButton = new System.Windows.Forms.Button();
            this.mResoreDefaultsButton = new System.Windows.Forms.Button();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mFilesListView = new Melrovex.TLV.Tree.TreeListView();
            this.mNameTC = new Melrovex.TLV.Tree.TreeColumn();
            this.mIconNode = new Melrovex.TLV.Tree.NodeControls.NodeIcon();
            this.mValueNode = new Melrovex.TLV.Tree.NodeControls.NodeTextBox();
            this.mFilesImageList = new System.Windows.Forms.ImageList(this.components);
            this.mNameNode = new Studio.View.Panel.Options.Pages.CustomNodeTextBox();
            this.mFilesFlowLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.mTableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mNameNode
            // 
            this.mNameNode.DataPropertyName = "Name";
            this.mNameNode.EditEnabled = false;
            this.mNameNode.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mNameNode.IncrementalSearchEnabled = true;
            this.mNameNode.LeftMargin = 3;
            this.mNameNode.ParentColumn = this.mFileTypeTC;
            // 
            // mFileTypeTC
            // 
            this.mFileTypeTC.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mFileTypeTC.Text = "File Type";
            this.mFileTypeTC.TooltipText = null;
            this.mFileTypeTC.Width = 200;
            // 
            // mFilesFlowLayoutPanel
            // 
            this.mFilesFlowLayoutPanel.AutoSize = true;
            this.mFilesFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mFilesFlowLayoutPanel.Controls.Add(this.mFilesAddButton);
            this.mFilesFlowLayoutPanel.Controls.Add(this.mFilesEditButton);
            this.mFilesFlowLayoutPanel.Controls.Add(this.mFilesRemoveButton);
            this.mFilesFlowLayoutPanel.Controls.Add(this.mExpandAllButton);
            this.mFilesFlowLayoutPanel.Controls.Add(this.mCollapseAllButton);
            this.mFilesFlowLayoutPanel.Controls.Add(this.mResoreDefaultsButton);
            this.mFilesFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mFilesFlowLayoutPanel.Location = new System.Drawing.Point(0, 288);
            this.mFilesFlowLayoutPanel.Name = "mFilesFlowLayoutPanel";
            this.mFilesFlowLayoutPanel.Size = new System.Drawing.Size(543, 74);
            this.mFilesFlowLayoutPanel.TabIndex = 2;
            // 
            // mFilesAddButton
            // 
            this.mFilesAddButton.AutoSize = true;
            this.mFilesAddButton.Location = new System.Drawing.Point(3, 5);
            this.mFilesAddButton.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mFilesAddButton.Name = "mFilesAddButton";
            this.mFilesAddButton.Size = new System.Drawing.Size(105, 27);
            this.mFilesAddButton.TabIndex = 0;
            this.mFilesAddButton.Text = "Add";
            this.mFilesAddButton.UseVisualStyleBackColor = true;
            this.mFilesAddButton.Click += new System.EventHandler(this.OnAddButtonClick);
            // 
            // mFilesEditButton
            // 
            this.mFilesEditButton.AutoSize = true;
            this.mFilesEditButton.Location = new System.Drawing.Point(111, 5);
            this.mFilesEditButton.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
            this.mFilesEditButton.Name = "mFilesEditButton";
            this.mFilesEditButton.Size = new System.Drawing.Size(75, 27);
            this.mFilesEditButton.TabIndex = 1;
            this.mFilesEditButton.Text = "Edit...";
            this.mFilesEditButton.UseVisualStyleBackColor = true;
            this.mFilesEditButton.Click += new System.EventHandler(this.OnEditButtonClick);
            // 
            // mFilesRemoveButton
            // 
            this.mFilesRemoveButton.AutoSize = true;
            this.mFilesRemoveButton.Location = new System.Drawing.Point(189, 5);
            this.mFilesRemoveButton.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
            this.mFilesRemoveButton.Name = "mFilesRemoveButton";
            this.mFilesRemoveButton.Size = new System.Drawing.Size(75, 27);
            this.mFilesRemoveButton.TabIndex = 2;
            this.mFilesRemoveButton.Text = "Delete";
            this.mFilesRemoveButton.UseVisualStyleBackColor = true;
            this.mFilesRemoveButton.Click += new System.EventHandler(this.OnDeleteButtonClick);
            // 
            // mExpandAllButton
            // 
            this.mExpandAllButton.AutoSize = true;
            this.mExpandAllButton.Location = new System.Drawing.Point(267, 5);
            this.mExpandAllButton.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
            this.mExpandAllButton.Name = "mExpandAllButton";
            this.mExpandAllButton.Size = new System.Drawing.Size(84, 27);
            this.mExpandAllButton.TabIndex = 3;
            this.mExpandAllButton.Text = "Expand All";
            this.mExpandAllButton.UseVisualStyleBackColor = true;
            this.mExpandAllButton.Click += new System.EventHandler(this.OnExpandAllButtonClick);
            // 
            // mCollapseAllButton
            // 
            this.mCollapseAllButton.AutoSize = true;
            this.mCollapseAllButton.Location = new System.Drawing.Point(354, 5);
            this.mCollapseAllButton.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
            this.mCollapseAllButton.Name = "mCollapseAllButton";
            this.mCollapseAllButton.Size = new System.Drawing.Size(91, 27);
            this.mCollapseAllButton.TabIndex = 4;
            this.mCollapseAllButton.Text = "Collapse All";
            this.mCollapseAllButton.UseVisualStyleBackColor = true;
            this.mCollapseAllButton.Click += new System.EventHandler(this.OnCollapseAllButtonClick);
            // 
            // mResoreDefaultsButton
            // 
            this.mResoreDefaultsButton.AutoSize = true;
            this.mResoreDefaultsButton.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mResoreDefaultsButton.Location = new System.Drawing.Point(0, 42);
            this.mResoreDefaultsButton.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
            this.mResoreDefaultsButton.Name = "mResoreDefaultsButton";
            this.mResoreDefaultsButton.Size = new System.Drawing.Size(110, 27);
            this.mResoreDefaultsButton.TabIndex = 5;
            this.mResoreDefaultsButton.Text = "Restore Defaults...";
            this.mResoreDefaultsButton.UseVisualStyleBackColor = true;
            this.mResoreDefaultsButton.Click += new System.EventHandler(this.mResoreDefaultsButton_Click);
            // 
            // mPictureBox
            // 
            this.mPictureBox.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mPictureBox.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.mPictureBox.Location = new System.Drawing.Point(3, 8);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(32, 32);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 10;
            this.mPictureBox.TabStop = false;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mInfoLabel.AutoSize = true;
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(41, 18);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(379, 13);
            this.mInfoLabel.TabIndex = 9;
            this.mInfoLabel.Text = "Here, you can maintain files extensions and associate editors with files types.";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 2;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Controls.Add(this.mInfoLabel, 0, 0);
            this.mTableLayoutPanel.Controls.Add(this.mPictureBox, 0, 0);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 1;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.Size = new System.Drawing.Size(543, 49);
            this.mTableLayoutPanel.TabIndex = 5;
            // 
            // mFilesListView
            // 
            this.mFilesListView.AutoResizeColumns = true;
            this.mFilesListView.BackColor = System.Drawing.SystemColors.Window;
            this.mFilesListView.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.mFilesListView.Columns.Add(this.mFileTypeTC);
            this.mFilesListView.Columns.Add(this.mNameTC);
            this.mFilesListView.DefaultToolTipProvider = null;
            this.mFilesListView.DisableDefaultAppKeyBehaviour = false;
            this.mFilesListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFilesListView.DragDropMarkColor = System.Drawing.Color.Black;
            this.mFilesListView.FullRowSelect = true;
            this.mFilesListView.GridLineStyle = Melrovex.TLV.Tree.GridLineStyle.Vertical;
            this.mFilesListView.LineColor = System.Drawing.SystemColors.ControlDark;
            this.mFilesListView.Location = new System.Drawing.Point(0, 49);
            this.mFilesListView.Model = null;
            this.mFilesListView.Name = "mFilesListView";
            this.mFilesListView.NodeControls.Add(this.mIconNode);
            this.mFilesListView.NodeControls.Add(this.mNameNode);
            this.mFilesListView.NodeControls.Add(this.mValueNode);
            this.mFilesListView.RowHeight = 19;
            this.mFilesListView.SelectedNode = null;
            this.mFilesListView.Size = new System.Drawing.Size(543, 239);
            this.mFilesListView.TabIndex = 0;
            this.mFilesListView.UseColumns = true;
            this.mFilesListView.NodeMouseDoubleClick += new System.EventHandler<Melrovex.TLV.Tree.TreeNodeAdvMouseEventArgs>(this.OnFileListViewNodeMouseDoubleClick);
            this.mFilesListView.SelectionChanged += new System.EventHandler(this.OnFilesListViewSelectionChanged);
            // 
            // mNameTC
            // 
            this.mNameTC.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mNameTC.Text = "Name";
            this.mNameTC.TooltipText = null;
            this.mNameTC.Width = 400;
            // 
            // mIconNode
            // 
            this.mIconNode.DataPropertyName = "Icon";
            this.mIconNode.LeftMargin = 1;
            this.mIconNode.ParentColumn = this.mFileTypeTC;
            // 
            // mValueNode
            // 
            this.mValueNode.DataPropertyName = "Value";
            this.mValueNode.EditEnabled = false;
            this.mValueNode.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mValueNode.IncrementalSearchEnabled = true;
            this.mValueNode.LeftMargin = 3;
            this.mValueNode.ParentColumn = this.mNameTC;
            this.mValueNode.Trimming = System.Drawing.StringTrimming.EllipsisPath;
            // 
            // mFilesImageList
            // 
            this.mFilesImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("mFilesImageList.ImageStream")));
            this.mFilesImageList.TransparentColor = System.Drawing.Color.Transparent;
            this.mFilesImageList.Images.SetKeyName(0, "");
            this.mFilesImageList.Images.SetKeyName(1, "DocumentHS.png");
            this.mFilesImageList.Images.SetKeyName(2, "RelationshipsHS.png");
            this.mFilesImageList.Images.SetKeyName(3, "window.png");
            this.mFilesImageList.Images.SetKeyName(4, "OpenSelectedItemHS.png");
            this.mFilesImageList.Images.SetKeyName(5, "networkConnections.png");
            // 
            // FileTypesOptionsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScrollMinSize = new System.Drawing.Size(292, 222);
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.mFilesListView);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mFilesFlowLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MinimumSize = new System.Drawing.Size(200, 196);
            this.Name = "FileTypesOptionsPage";
            this.Size = new System.Drawing.Size(543, 362);
            this.mFilesFlowLayoutPanel.ResumeLayout(false);
            this.mFilesFlowLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

    }
}
