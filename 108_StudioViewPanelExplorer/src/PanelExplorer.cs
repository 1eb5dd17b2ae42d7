/*
 * Hosts the docked explorer panel: a tree list of the data model plus a merged toolbar and context
 * menus, and it switches between progress, start-information and tree layouts. The presenter and
 * its DataFacade drive the panel through the public InsertTLV, RemoveTLV, UpdateTLV, RefreshTLV,
 * ExpandTLV and view-state methods, each of which re-invokes itself on the UI thread before
 * touching SelectedModelItem, the TLVModel bound to the control. Selection flows both ways:
 * SelectionChanged pushes the chosen node's proxy into DataFacade.SelectedElement, and
 * SelectedNodeTLV selects nodes from outside. The StopUpdateData flag breaks the loop between the
 * two directions. Drag and drop turns into presenter paste or link calls, and printing hands the
 * current model to a reusable print document.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

using Melrovex;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;

using Studio.Data.Library;
using Studio.Infrastructure;
using Studio.Security;
using Studio.View.Library;
using Studio.View.Library.Classes;
using Studio.View.Module.General;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.View.Module.General.TLV.Controls;
using Studio.View.Module.Print;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;

using Element = Studio.Data.Library.IElementProxy;
using ViewModule = Studio.View.Module.General.ViewModule;
using Studio.MsgBox;

namespace Studio.View.Panel.Explorer
{
    public sealed class PanelExplorer : WinFormsUI.Docking.DockContent, IPanelExplorerView, IView, IPrintable
    {
        /// <summary>
        /// Key for the general view module in ViewModulesCollection. Node renaming, node helper
        /// lookup and creating the first model all depend on this module being registered.
        /// </summary>
        const string GeneralViewModuleName = "Studio.View.Module.General.ViewModule";
        const string FontName = "Tahoma";
        /// <summary>
        /// Data format under which DragOver and DragDrop read back the TreeNodeAdv that ItemDrag
        /// passed to DoDragDrop. If the format does not match, both handlers see no source node and
        /// do nothing.
        /// </summary>
        const string PersistanceObject = "WindowsForms10PersistentObject";

        #region Private attributes
        /// <summary>
        /// Node whose own Toolbar is currently merged into mToolStrip. Null means no node toolbar
        /// is merged; in that state the default strip may be merged instead.
        /// </summary>
        private TLVElement mPreviousSelection;
        private ToolStripMenuItem mNewSystemTSMI;
        private ToolStripMenuItem mOpenSystemTSMI;
        private ToolStripMenuItem mImportSystemElementsTSMI;
        private ToolStripButton mNewSystemTSB;
        private ToolStripButton mOpenSystemTSB;
        private ToolStripButton mImportSystemElementsTSB;
        private readonly CustomPageSetupDialog mPageSetupDialog = new CustomPageSetupDialog();
        private readonly PrintDialog mPrintDialog = new PrintDialog();
        /// <summary>
        /// Re-entrancy guard behind StopUpdateData. The lock object serialises reads and writes
        /// because the flag can be touched from Invoke-marshalled calls.
        /// </summary>
        private bool mStopUpdateData = false;
        private object mStopUpdateDataLock = new object();
        #endregion Private attributes

        #region Public attributes
        /// <summary>
        /// Created in InitializeFonts and disposed and nulled in Dispose. Only DefaultViewFont is
        /// applied to the tree here.
        /// </summary>
        public Font DefaultViewFont { get; private set; }

        public Font ItalicViewFont { get; private set; }

        public Font BoldViewFont { get; private set; }

        /// <summary>
        /// Tree model bound to TLVControl. It stays null until the first InsertTLV builds it from
        /// the general module's NodeHelpers. ExpandTLV, UpdateTLV, CheckSelectedTLVNode and the
        /// rename handler dereference it without a check, so they require an earlier insert.
        /// </summary>
        TLVModel SelectedModelItem { get; set; }

        /// <summary>
        /// Created in the constructor with this view. It supplies DataFacade, ExplorerShowLines,
        /// PasteElement and LinkTemplateToDevice.
        /// </summary>
        PanelExplorerPresenter Presenter { get; set; }
        #endregion Public attributes

        #region Accessors

        public TreeListView TLVControl
        {
            get { return this.mTreeListView; }
        }

        public ToolStrip ToolStrip
        {
            get { return this.mToolStrip; }
        }

        public ContextMenuStrip DefaultContextMenu
        {
            get { return this.mDefaultContextMenu; }
        }

        public ToolStrip DefaultToolStrip
        {
            get { return this.mDefaultToolStrip; }
        }
        #endregion
        /// <summary>
        /// Single print document reused for every print request. PrintDocument assigns it the
        /// current model each time it is fetched.
        /// </summary>
        private readonly PrintablePanelExplorer mPrintDocument = new PrintablePanelExplorer();

        #region Constructor
        /// <summary>
        /// The order of steps matters. The controls from InitializeComponent and the fonts must
        /// exist before TLVControl.Font is assigned. The default menu and strip items must exist
        /// before ChangeLanguage sets their texts. Presenter must exist before ShowLines can be
        /// read from it.
        /// </summary>
        public PanelExplorer()
        {
            this.InitializeComponent();
            this.InitializeFonts();

            this.InitializeDefaultContextMenu();
            this.InitializeDefaultToolStrip();

            // The panel starts in Progress and stays there until OnLoad or UpdateViewState sees an
            // initialized data facade.
            this.SetViewState(ViewState.Progress);

            this.Presenter = new PanelExplorerPresenter(this);

            this.TLVControl.Font = DefaultViewFont;
            this.TLVControl.ShowLines = this.Presenter.ExplorerShowLines;

            // The icon and text node controls share NameColumn. The icon is added first, so it
            // comes before the text in the NodeControls list.
            IconTLVControl controlIcon = new IconTLVControl();
            controlIcon.ParentColumn = NameColumn;
            TLVControl.NodeControls.Add(controlIcon);

            // The property-name strings tell the text control which node members supply its
            // colour, font, displayed text and name.
            TextBoxTLVControl controlText = new TextBoxTLVControl();
            controlText.ParentColumn = NameColumn;
            controlText.EditEnabled = false;
            controlText.ColorProperty = "ForeColor";
            controlText.FontProperty = "NodeFont";
            controlText.DataPropertyName = "Text";
            controlText.NameProperty = "Name";
            // This later assignment wins, so in-place rename is enabled. With EditOnDlbClick
            // false, a double-click runs the default action through NodeMouseDoubleClick rather
            // than starting an edit.
            controlText.EditEnabled = true;
            controlText.LeftMargin = 3;
            controlText.EditOnDlbClick = false;

            // Renames go through text_NodeRenamed, which can reject the new name by refreshing the
            // node back to its data.
            controlText.NodeRenamed += text_NodeRenamed;
            TLVControl.NodeControls.Add(controlText);

            this.TLVControl.DefaultToolTipProvider = new TLVElementToolTipProvider();

            this.TLVControl.MouseUp += mTreeListView_MouseUp;
            this.TLVControl.MouseDown += mTreeListView_MouseDown;
            this.TLVControl.SelectionChanged += mTreeListView_SelectionChanged;
            this.TLVControl.NodeMouseDoubleClick += mTreeListView_NodeMouseDoubleClick;

            this.TLVControl.ItemDrag += mTreeListView_ItemDrag;
            this.TLVControl.DragDrop += mTreeListView_DragDrop;
            this.TLVControl.DragOver += mTreeListView_DragOver;

            this.TLVControl.KeyDown += mTreeListView_KeyDown;

            // Localised texts are applied only at run time. In the designer the items keep their
            // empty or designer texts.
            if (!this.DesignMode) { this.ChangeLanguage(LanguageResources.Manager); }
        }

        /// <summary>
        /// Shown when right-clicking empty space or pressing the Apps key with no selection. Each
        /// item is registered as an invoker of a named command, and Dispose removes exactly these
        /// registrations.
        /// </summary>
        private void InitializeDefaultContextMenu()
        {
            // Created inside the components container, so components.Dispose in Dispose also
            // disposes this menu.
            this.mDefaultContextMenu = new ContextMenuStrip(this.components);
            this.mDefaultContextMenu.Name = "mDefaultContextMenu";

            this.mNewSystemTSMI = new ToolStripMenuItem();
            this.mOpenSystemTSMI = new ToolStripMenuItem();
            this.mImportSystemElementsTSMI = new ToolStripMenuItem();

            this.mDefaultContextMenu.Items.AddRange(new ToolStripItem[] { this.mNewSystemTSMI, this.mOpenSystemTSMI, this.mImportSystemElementsTSMI });

            this.mNewSystemTSMI.Name = "mNewSystemTSMI";
            this.mNewSystemTSMI.Image = global::Studio.View.Panel.Explorer.Properties.Resources.NewFolderHS;
            this.mOpenSystemTSMI.Name = "mOpenSystemTSMI";
            this.mOpenSystemTSMI.Image = global::Studio.View.Panel.Explorer.Properties.Resources.MoveFolderHS;
            this.mImportSystemElementsTSMI.Name = "mImportSystemElementsTSMI";
            this.mImportSystemElementsTSMI.Image = global::Studio.View.Panel.Explorer.Properties.Resources.MoveToFolderHS;

            CommandManager.GetCommand("NodeNewStorage").InvokerAdd(this.mNewSystemTSMI);
            CommandManager.GetCommand("NodeAttachStorage").InvokerAdd(this.mOpenSystemTSMI);
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(this.mImportSystemElementsTSMI);

        }

        /// <summary>
        /// Mirrors the default context menu as image-only buttons. TLVELementHelperSelect merges
        /// this strip into mToolStrip whenever no node-specific toolbar applies.
        /// </summary>
        private void InitializeDefaultToolStrip()
        {
            this.mDefaultToolStrip = new ToolStrip();
            this.mDefaultToolStrip.Name = "mDefaultToolStrip";

            this.mNewSystemTSB = new ToolStripButton();
            this.mOpenSystemTSB = new ToolStripButton();
            this.mImportSystemElementsTSB = new ToolStripButton();

            this.mDefaultToolStrip.Items.AddRange(new ToolStripItem[] { this.mNewSystemTSB, this.mOpenSystemTSB, this.mImportSystemElementsTSB });

            this.mNewSystemTSB.Image = global::Studio.View.Panel.Explorer.Properties.Resources.NewFolderHS;
            this.mNewSystemTSB.Name = "mNewSystemTSB";
            this.mNewSystemTSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;

            this.mOpenSystemTSB.Image = global::Studio.View.Panel.Explorer.Properties.Resources.MoveFolderHS;
            this.mOpenSystemTSB.Name = "mOpenSystemTSB";
            this.mOpenSystemTSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;

            this.mImportSystemElementsTSB.Image = global::Studio.View.Panel.Explorer.Properties.Resources.MoveToFolderHS;
            this.mImportSystemElementsTSB.Name = "mImportSystemElementsTSB";
            this.mImportSystemElementsTSB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;

            CommandManager.GetCommand("NodeNewStorage").InvokerAdd(this.mNewSystemTSB);
            CommandManager.GetCommand("NodeAttachStorage").InvokerAdd(this.mOpenSystemTSB);
            CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerAdd(this.mImportSystemElementsTSB);

        }

        /// <summary>
        /// The three fonts share family and size and differ only in style. Callers outside this
        /// class use them to style nodes.
        /// </summary>
        private void InitializeFonts()
        {
            this.DefaultViewFont = new Font(FontName, 8.25F, System.Drawing.FontStyle.Regular,
                                            System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.BoldViewFont = new Font(FontName, 8.25F, System.Drawing.FontStyle.Bold,
                                         System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.ItalicViewFont = new Font(FontName, 8.25F, System.Drawing.FontStyle.Italic,
                                           System.Drawing.GraphicsUnit.Point, ((byte)(238)));
        }
        #endregion Constructor

        #region Private events
        /// <summary>
        /// A name that is empty, or that starts with '.' after trimming, is rejected by refreshing
        /// the model node, which restores the displayed text from its data. For example, " .cfg"
        /// trims to ".cfg" and is rejected. Otherwise the general module applies the new name,
        /// keeping the existing description.
        /// </summary>
        private void text_NodeRenamed(object sender, NodeRenamedEventArgs e)
        {
            Element dataItem = ((TLVElement)e.EditedNode.Tag).Data;
            if (string.IsNullOrEmpty(e.NewName) || e.NewName.Trim().StartsWith("."))
            {
                SelectedModelItem.Refresh(dataItem.Data, true);
                return;
            }

            // Without the general module the rename is dropped, and the edited text is not
            // refreshed back.
            if (!ViewModulesCollection.Instance.Contains(GeneralViewModuleName)) { return; }

            ViewModule generalModule = ViewModulesCollection.Instance[GeneralViewModuleName] as ViewModule;
            if (generalModule != null)
            {
                generalModule.UpdateNode(dataItem, e.NewName, dataItem.Data.Description);
            }

            // The expansion flags are copied from the control into the model before Refresh and
            // written back after it. This keeps the subtree's open and closed state as the user
            // had it.
            TLVElement tlvElement = SelectedModelItem.FindNodeInFlatList(dataItem.Data);
            this.UpdateElementsBasedOnControlNodes(tlvElement, TLVControl.FindNodeByTag(tlvElement));

            SelectedModelItem.Refresh(dataItem.Data, true);

            this.UpdateControlNodesBasedOnElements(TLVControl.FindNodeByTag(tlvElement), tlvElement);

            // Re-selects the renamed element's current tree node, which fires SelectionChanged and
            // updates the facade.
            TLVControl.SelectedNode = TLVControl.FindNodeByTag(tlvElement);
        }

        /// <summary>
        /// Returns true only when the node's tag is a TLVElement whose proxy Data is an
        /// IConnectionProxy. A null node, null tag or null proxy gives false.
        /// </summary>
        private bool IsConnectionNode(TreeNodeAdv node)
        {
            if (node == null) { return false; }
            if (node.Tag == null) { return false; }

            TLVElement tlvElement = node.Tag as TLVElement;
            if (tlvElement == null) { return false; }
            if (tlvElement.Data == null) { return false; }
            if (!(tlvElement.Data is Studio.Data.Library.Device.Connection.IConnectionProxy)) { return false; }

            return true;
        }

        /// <summary>
        /// If the guard is already set, the key is ignored entirely, including the final
        /// resynchronisation. While a key's command runs, the guard keeps any SelectionChanged it
        /// raises from reaching the facade. Once the guard is cleared, the facade selection is
        /// reassigned to itself so its setter runs again after the command, and
        /// CheckSelectedTLVNode realigns the facade with the control.
        /// </summary>
        private void mTreeListView_KeyDown(object sender, KeyEventArgs e)
        {
            if (StopUpdateData) { return; }
            StopUpdateData = true;

            switch (e.KeyCode)
            {
                case Keys.Delete:
                    // Delete picks the connection-specific removal command for connection nodes
                    // and the generic NodeRemove for everything else.
                    if (IsConnectionNode(TLVControl.SelectedNode))
                    {
                        CommandManager.GetCommand("ConnectionNodeRemove").Execute();
                    }
                    else
                    {
                        CommandManager.GetCommand("NodeRemove").Execute();
                    }  
                    break;
                case Keys.Return:
                    this.PerformDefaultTLVAction();
                    break;
                case Keys.Apps:
                    TreeNodeAdv selectNode = this.TLVControl.SelectedNode;
                    if (selectNode != null)
                    {
                        Rectangle nodeBound = this.TLVControl.GetNodeBound(selectNode);

                        TLVElement tlvElement = selectNode.Tag as TLVElement;
                        if (tlvElement != null)
                        {
                            // The menu opens below the node, shifted right by half the control
                            // width. For a node bound at (20, 40) with height 16 in a
                            // 300-pixel-wide control, it appears at (170, 56).
                            tlvElement.Menu.Show(this.mTreeListView,
                                new Point(nodeBound.X + (this.mTreeListView.Width / 2), nodeBound.Y + nodeBound.Height));
                        }
                    }
                    else
                    {
                        // With no selection, the default menu opens at the control's top-left
                        // corner.
                        DefaultContextMenu.Show(this.mTreeListView, 0, 0);
                    }
                    break;
            }

            StopUpdateData = false;

            if (this.Presenter.DataFacade.SelectedElement != null)
            {
                Presenter.DataFacade.SelectedElement = Presenter.DataFacade.SelectedElement;
            }

            CheckSelectedTLVNode();
        }

        /// <summary>
        /// The effect starts as None and is raised only for valid targets, so returning early
        /// refuses the drop. The template link rule is checked first and returns on success, so the
        /// move and copy rules never apply to a link. Shift is tested before Ctrl, so holding both
        /// gives Move when Move is possible.
        /// </summary>
        private void mTreeListView_DragOver(object sender, DragEventArgs e)
        {
            e.Effect = DragDropEffects.None;
            TreeNodeAdv dragSourceNode = e.Data.GetData(PersistanceObject) as TreeNodeAdv;
            if (dragSourceNode == null) { return; }

            Point p = this.mTreeListView.PointToClient(new Point(e.X, e.Y));

            TreeNodeAdv targetNode = this.mTreeListView.GetNodeAt(p);
            if (targetNode == null) { return; }

            // Both casts assume every node tag is a TLVElement with a non-null proxy and model
            // element.
            IElement tlvTargetElement = ((TLVElement)targetNode.Tag).Data.Data;
            IElement tlvSourceElement = ((TLVElement)dragSourceNode.Tag).Data.Data;

            DataFileFolder dataFileFolder = tlvTargetElement as DataFileFolder;
            // A folder with IsS30RelatedFolder set never accepts a move or copy drop.
            bool isS30File = dataFileFolder != null ? dataFileFolder.IsS30RelatedFolder : false;

            // Rule to associate a device based on its template.
            var dataDeviceTarget = tlvTargetElement as DataDevice;
            // A link is offered only when a non-template device is dropped on a template device
            // and both PresentedModel strings are non-empty and equal. String.Equals is ordinal,
            // so "A" and "a" do not link.
            if (dataDeviceTarget != null)
            {
                if (dataDeviceTarget.IsTemplate)
                {
                    var dataDeviceSource = tlvSourceElement as DataDevice;
                    if (dataDeviceSource != null && !dataDeviceSource.IsTemplate)
                    {
                        if (!string.IsNullOrEmpty(dataDeviceTarget.PresentedModel) && !string.IsNullOrEmpty(dataDeviceSource.PresentedModel)
                            && dataDeviceTarget.PresentedModel.Equals(dataDeviceSource.PresentedModel))
                        {
                            e.Effect = DragDropEffects.Link;
                            this.TLVControl.SelectedNode = targetNode;
                            return;
                        }
                    }
                }
            }

            // The target must accept the source type, be accessible, and not be a folder with
            // IsS30RelatedFolder set. The move condition also rejects dropping into the element's
            // current parent.
            if (tlvTargetElement.Elements.IsCompatible(tlvSourceElement) && Tools.IsElementAccessible(tlvTargetElement) && (!isS30File))
            {
                //Shift key = move, cannot move in same folder
                if (((e.KeyState & 4) == 4) && (e.AllowedEffect & DragDropEffects.Move) == DragDropEffects.Move
                    && tlvTargetElement != tlvSourceElement.Parent)
                {
                    e.Effect = DragDropEffects.Move;
                }
                else if (((e.KeyState & 8) == 8) && (e.AllowedEffect & DragDropEffects.Copy) == DragDropEffects.Copy) //CTRL key =  copy
                {
                    e.Effect = DragDropEffects.Copy;
                }

                // The target is highlighted even when no modifier is held and the effect stays
                // None.
                this.TLVControl.SelectedNode = targetNode;
            }
        }

        /// <summary>
        /// The target is recomputed from the drop point and the effect chosen in DragOver is
        /// replayed. Systems (DataStorage) are refused with a message before any paste. Any
        /// exception from the presenter or the tree update is shown as the full exception text, and
        /// the target is then left unexpanded.
        /// </summary>
        private void mTreeListView_DragDrop(object sender, DragEventArgs e)
        {
            Point p = this.mTreeListView.PointToClient(new Point(e.X, e.Y));

            TreeNodeAdv targetNode = this.mTreeListView.GetNodeAt(p);

            TreeNodeAdv dragSourceNode = e.Data.GetData(PersistanceObject) as TreeNodeAdv;

            if (targetNode == null || dragSourceNode == null) { return; }

            IElement tlvTargetElement = ((TLVElement)targetNode.Tag).Data.Data;
            IElement tlvSourceElement = ((TLVElement)dragSourceNode.Tag).Data.Data;

            if (tlvSourceElement is DataStorage)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                      LanguageResources.GetString("CannotMoveSystems"), LanguageResources.GetString("Information"),
                                      MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            try
            {
                switch (e.Effect)
                {
                    case DragDropEffects.Move:
                        // The third argument is true for a move and false for a copy. On a move,
                        // the old tree node is removed and the returned element inserted only when
                        // the paste returned an element.
                        IElement movedElement = this.Presenter.PasteElement(((TLVElement)dragSourceNode.Tag).Data, ((TLVElement)targetNode.Tag).Data, true, false);
                        if (movedElement != null)
                        {
                            this.RemoveTLV(tlvSourceElement);
                            this.InsertTLV(movedElement);
                        }
                        break;

                    case DragDropEffects.Copy:
                        IElement copiedElement = this.Presenter.PasteElement(((TLVElement)dragSourceNode.Tag).Data, ((TLVElement)targetNode.Tag).Data, false, false);
                        this.InsertTLV(copiedElement);
                        break;

                    case DragDropEffects.Link:
                        // A link changes no tree nodes here; only the presenter call runs.
                        this.Presenter.LinkTemplateToDevice(((TLVElement)dragSourceNode.Tag).Data, ((TLVElement)targetNode.Tag).Data);
                        break;
                }

                targetNode.Expand();
            }
            catch (Exception dragDropException)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                      dragDropException.ToString(),
                                      LanguageResources.GetString("Error"),
                                      MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Only the first dragged node is used, which matches the Single selection mode set in
        /// InitializeComponent. Elements that cannot be removed are offered only Copy and Link.
        /// DragOver's AllowedEffect test then never yields Move for them.
        /// </summary>
        private void mTreeListView_ItemDrag(object sender, ItemDragEventArgs e)
        {
            bool canRemove = true;
            TreeNodeAdv[] nodes = e.Item as TreeNodeAdv[];
            if (nodes == null || nodes.Length == 0) { return; }

            TreeNodeAdv dragNode = nodes[0];

            if (dragNode == null) { return; }

            try
            {
                if (!Tools.IsElementRemovable(((TLVElement)dragNode.Tag).Data.Data)) { canRemove = false; }

                if (canRemove)
                {
                    base.DoDragDrop(nodes[0], DragDropEffects.Copy | DragDropEffects.Move | DragDropEffects.Link);
                }
                else
                {
                    base.DoDragDrop(nodes[0], DragDropEffects.Copy | DragDropEffects.Link);
                }
            }
            catch (Exception)
            {
                // Protection against copy error on signal list containing element belonging to deleted devices
            }
        }

        /// <summary>
        /// Only the left button runs the default action. Other buttons fall through with no effect
        /// here.
        /// </summary>
        private void mTreeListView_NodeMouseDoubleClick(object sender, TreeNodeAdvMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                this.PerformDefaultTLVAction();
            }
        }

        /// <summary>
        /// Pressing on empty space clears the selection, so a following right-click opens the
        /// default menu.
        /// </summary>
        private void mTreeListView_MouseDown(object sender, MouseEventArgs e)
        {
            if (this.mTreeListView.GetNodeAt(new Point(e.X, e.Y)) == null)
            {
                this.mTreeListView.SelectedNode = null;
            }
        }

        /// <summary>
        /// The guard keeps the SelectedNodeTLV setter from moving the control selection again,
        /// because SetTLVNodeSelect returns at its StopUpdateData check after merging the toolbar.
        /// The finally block clears the guard even if the facade setter throws.
        /// </summary>
        private void mTreeListView_SelectionChanged(object sender, EventArgs e)
        {
            if (StopUpdateData) { return; }

            StopUpdateData = true;

            try
            {
                TreeNodeAdv selectedNode = this.mTreeListView.SelectedNode;

                SelectedNodeTLV = selectedNode == null ? null : selectedNode.Tag as TLVElement;

                this.TLVELementHelperSelect(SelectedNodeTLV);

                // A null tag or no selection publishes null to the facade.
                this.Presenter.DataFacade.SelectedElement = SelectedNodeTLV == null ? null : this.SelectedNodeTLV.Data;
            }
            finally
            {
                StopUpdateData = false;
            }
        }

        /// <summary>
        /// Only a single right click opens a menu. It is the node's own menu at the click point, or
        /// the default menu over empty space.
        /// </summary>
        private void mTreeListView_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right && e.Clicks == 1)
            {
                TreeNodeAdv selectedNode = this.mTreeListView.GetNodeAt(new Point(e.X, e.Y));
                if (selectedNode != null)
                {
                    (selectedNode.Tag as TLVElement).Menu.Show(this.mTreeListView, e.X, e.Y);
                }
                else
                {
                    DefaultContextMenu.Show(this.mTreeListView, e.X, e.Y);
                }
            }
        }
        #endregion

        #region Override events
        /// <summary>
        /// If the facade is already initialized at load, the layout switches straight to Tree or
        /// Information; otherwise it stays in Progress. base.OnLoad sits in finally so the Load
        /// event is still raised if UpdateViewState throws.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            try
            {
                if (Presenter.DataFacade.IsInitialized)
                {
                    UpdateViewState();
                }
            }
            finally
            {
                base.OnLoad(e);
            }
        }
        #endregion

        #region TLV management

        /// <summary>
        /// A default action needs both a default menu item and IsDefaultActionAllowed. For a
        /// disabled item that has tooltip text, that text is shown at the cursor for 2000 ms before
        /// PerformClick. Afterwards CheckSelectedTLVNode realigns the facade with the control.
        /// </summary>
        private void PerformDefaultTLVAction()
        {
            TLVElement tlvElement = this.SelectedNodeTLV;
            if (tlvElement == null) { return; }
            if (tlvElement.DefaultContextMenuItem != null && tlvElement.IsDefaultActionAllowed())
            {
                if (!tlvElement.DefaultContextMenuItem.Enabled && !String.IsNullOrEmpty(tlvElement.DefaultContextMenuItem.ToolTipText))
                {
                    this.mToolTip.Show(tlvElement.DefaultContextMenuItem.ToolTipText, this, PointToClient(Cursor.Position), 2000);
                }
                tlvElement.DefaultContextMenuItem.PerformClick();
            }
            CheckSelectedTLVNode();
        }

        /// <summary>
        /// The guard is a plain flag, not a count. Any code that sets it to false ends the guard
        /// for every caller that set it to true, including nested ones.
        /// </summary>
        public bool StopUpdateData
        {
            get
            {
                lock (this.mStopUpdateDataLock)
                {
                    return this.mStopUpdateData;
                }
            }
            set
            {
                lock (this.mStopUpdateDataLock)
                {
                    this.mStopUpdateData = value;
                }
            }
        }

        /// <summary>
        /// Helpers are looked up in order: exact TypeId, then the runtime type's full name, then
        /// the TypeId text before its last comma, then the helper for IElement. For a TypeId
        /// "Foo.Bar, Lib" with no exact match, the third step looks up "Foo.Bar". Null is returned
        /// when the general module, the node, its proxy or its model element is missing.
        /// </summary>
        private INodeHelper GetTLVElementHelper(TLVElement value)
        {
            if (!ViewModulesCollection.Instance.Contains(GeneralViewModuleName)) { return null; }

            ViewModule generalModule = ViewModulesCollection.Instance[GeneralViewModuleName] as ViewModule;
            if (generalModule == null) { return null; }
            if (value == null) { return null; }
            Element dataItem = value.Data;
            if (dataItem == null) { return null; }
            IElement modelItem = dataItem.Data;
            if (modelItem == null) { return null; }

            int index = modelItem.TypeId.LastIndexOf(',');
            if (generalModule.NodeHelpers.Contains(modelItem.TypeId)) { return generalModule.NodeHelpers[modelItem.TypeId]; }
            if (generalModule.NodeHelpers.Contains(modelItem.GetType().ToString())) { return generalModule.NodeHelpers[modelItem.GetType().ToString()]; }
            if (index != -1) { return generalModule.NodeHelpers[modelItem.TypeId.Substring(0, index)]; }
            return generalModule.NodeHelpers[typeof(IElement).ToString()];
        }

        /// <summary>
        /// With a null node, the previous node's toolbar is reverted and the default strip merged
        /// back; if nothing was remembered, nothing changes. With a helper, whatever strip is
        /// currently merged is reverted, the helper is told of the selection, and the node's
        /// toolbar is merged only if it has items. Without a helper, the default strip returns.
        /// ShowItemToolTips is reset on every call.
        /// </summary>
        private void TLVELementHelperSelect(TLVElement node)
        {
            if (node == null)
            {
                if (this.mPreviousSelection != null)
                {
                    ToolStripManager.RevertMerge(this.mToolStrip, this.mPreviousSelection.Toolbar);
                    ToolStripManager.Merge(this.mDefaultToolStrip, this.mToolStrip);
                    this.mPreviousSelection = null;
                }
            }
            else
            {
                INodeHelper helper = GetTLVElementHelper(node);

                if (helper != null)
                {
                    // RevertMerge must name the strip that was actually merged, so
                    // mPreviousSelection decides between the node toolbar and the default strip.
                    if (this.mPreviousSelection != null) { ToolStripManager.RevertMerge(this.mToolStrip, this.mPreviousSelection.Toolbar); }
                    else { ToolStripManager.RevertMerge(this.mToolStrip, this.mDefaultToolStrip); }

                    helper.Select(node.Data);
                    if (node.Toolbar.Items.Count != 0)
                    {
                        ToolStripManager.Merge(node.Toolbar, this.mToolStrip);
                    }
                    // The node is remembered even when its toolbar is empty and nothing was
                    // merged.
                    this.mPreviousSelection = node;
                }
                else
                {
                    if (this.mPreviousSelection != null) { ToolStripManager.RevertMerge(this.mToolStrip, this.mPreviousSelection.Toolbar); }
                    ToolStripManager.Merge(this.mDefaultToolStrip, this.mToolStrip);
                    this.mPreviousSelection = null;
                }
            }
            this.mToolStrip.ShowItemToolTips = true;
        }

        /// <summary>
        /// Both directions are marshalled to the tree's thread. Setting a value always merges the
        /// toolbar, but moves the control selection only when StopUpdateData is clear.
        /// </summary>
        public TLVElement SelectedNodeTLV
        {
            get { return this.GetTLVNodeSelected(); }
            set { this.SetTLVNodeSelect(value); }
        }

        public TLVElement TLVRootElement
        {
            get { return this.GetTLVNodeRootElement(); }
        }

        private void SetTLVNodeSelect(TLVElement value)
        {
            if (this.mTreeListView.InvokeRequired)
            {
                object[] data = { value };
                // Invoke is synchronous, so the selection has changed by the time a background
                // caller continues.
                this.mTreeListView.Invoke(new Action<TLVElement>(this.SetTLVNodeSelect), data);
            }
            else
            {
                TLVELementHelperSelect(value);

                if (StopUpdateData) { return; }

                // The control is re-selected only when its current tag differs from the requested
                // element, which avoids a redundant SelectionChanged.
                if (this.mTreeListView.SelectedNode == null || !this.mTreeListView.SelectedNode.Tag.Equals(value))
                {
                    this.mTreeListView.SelectedNode = this.mTreeListView.FindNodeByTag(value);
                }
            }
        }

        /// <summary>
        /// Returns null when nothing is selected or the selected tag is not a TLVElement.
        /// </summary>
        private TLVElement GetTLVNodeSelected()
        {
            TLVElement result = null;

            if (this.mTreeListView.InvokeRequired)
            {
                result = this.mTreeListView.Invoke(new DelegatePvoidRTLVElement(this.GetTLVNodeSelected)) as TLVElement;
            }
            else
            {
                if (this.mTreeListView.SelectedNode != null) { result = this.mTreeListView.SelectedNode.Tag as TLVElement; }
            }

            return result;
        }

        /// <summary>
        /// The control selection wins. If the facade's element is missing from the model, or maps
        /// to a different node than the one selected, the facade is overwritten with the selected
        /// node's proxy. For example, a facade pointing at a removed element is replaced by the
        /// current node's data.
        /// </summary>
        private void CheckSelectedTLVNode()
        {
            if (this.mTreeListView.SelectedNode == null) { return; }

            TLVElement selectedElement = null;
            Element selectedElementTag = this.Presenter.DataFacade.SelectedElement;
            if (selectedElementTag != null)
            {
                IElement selectedModelElement = selectedElementTag.Data;
                if (selectedModelElement != null)
                {
                    var selectedNode = this .SelectedModelItem.FindNodeInFlatList(selectedModelElement);
                    if ((selectedNode != null))
                        selectedElement = selectedNode;
                }
            }

            if ((selectedElement == null) || (!this.TLVControl.SelectedNode.Tag.Equals(selectedElement)))
            {
                this.Presenter.DataFacade.SelectedElement = (this.TLVControl.SelectedNode.Tag as TLVElement).Data;
            }
        }
        #endregion

        #region IPanelExplorerView implementation
        /// <summary>
        /// BeginUpdate and EndUpdate batch the repaint of a full refresh without sorting. The
        /// show-lines setting is re-read at the same time.
        /// </summary>
        public void UpdateView()
        {
            if (this.InvokeRequired)
            {
                MethodInvoker del = new MethodInvoker(UpdateView);
                this.Invoke(del);
                return;
            }

            this.mTreeListView.BeginUpdate();

            this.mTreeListView.ShowLines = this.Presenter.ExplorerShowLines;

            if (this.SelectedModelItem != null)
            {
                this.SelectedModelItem.RefreshAllWithoutSorting();
            }

            this.mTreeListView.EndUpdate();
        }

        /// <summary>
        /// Unlike the surrounding members this one does not marshal, so callers must already be on
        /// the UI thread.
        /// </summary>
        public void UpdateTreeLinesStatus()
        {
            this.mTreeListView.ShowLines = this.Presenter.ExplorerShowLines;
        }

        /// <summary>
        /// The result stays Progress until the facade is initialized. After that it is Tree when
        /// the main container holds at least one element and Information when it holds none; for
        /// example, zero elements shows the start panel.
        /// </summary>
        public void UpdateViewState()
        {
            if (this.InvokeRequired)
            {
                MethodInvoker del = new MethodInvoker(this.UpdateViewState);
                this.Invoke(del);
                return;
            }
            ViewState newState = ViewState.Progress;
            if (this.Presenter.DataFacade.IsInitialized)
                newState = this.Presenter.DataFacade.MainContainer.Container.Elements.Count > 0 ? ViewState.Tree : ViewState.Information;
            this.SetViewState(newState);
        }

        /// <summary>
        /// mSplitContainer's first panel holds the tree and its second holds mInfoSplitContainer.
        /// That inner container's first panel is the progress panel and its second is the start
        /// panel. Each state collapses panels so only one of those three is visible; Tree leaves
        /// the hidden inner container as it was. Layout is suspended for the switch and resumed in
        /// finally.
        /// </summary>
        public void SetViewState(ViewState state)
        {
            if (this.InvokeRequired)
            {
                object[] arrayParams = { state };
                this.Invoke(new Action<ViewState>(this.SetViewState), arrayParams);
                return;
            }

            try
            {
                this.mSplitContainer.SuspendLayout();
                this.mInfoSplitContainer.SuspendLayout();
                this.mToolStrip.SuspendLayout();
                this.mTreeListView.SuspendLayout();
                switch (state)
                {
                    case ViewState.Information:
                        this.mSplitContainer.Panel1Collapsed = true;
                        this.mSplitContainer.Panel2Collapsed = false;
                        this.mInfoSplitContainer.Panel1Collapsed = true;
                        this.mInfoSplitContainer.Panel2Collapsed = false;
                        this.mToolStrip.Visible = false;
                        break;
                    case ViewState.Tree:
                        this.mSplitContainer.Panel1Collapsed = false;
                        this.mSplitContainer.Panel2Collapsed = true;
                        this.mToolStrip.Visible = true;
                        break;
                    case ViewState.Progress:
                        this.mSplitContainer.Panel1Collapsed = true;
                        this.mSplitContainer.Panel2Collapsed = false;
                        this.mInfoSplitContainer.Panel1Collapsed = false;
                        this.mInfoSplitContainer.Panel2Collapsed = true;
                        this.mToolStrip.Visible = false;
                        break;
                }
            }
            finally
            {
                this.mTreeListView.ResumeLayout();
                this.mToolStrip.ResumeLayout();
                this.mSplitContainer.ResumeLayout();
                this.mInfoSplitContainer.ResumeLayout();
            }
        }

        /// <summary>
        /// Marshals with a delegate that returns a value, so background callers still receive the
        /// inserted proxy. The model is created on first use and attached to the control only once.
        /// The result is null when the model's Insert returns null.
        /// </summary>
        public Element InsertTLV(IElement element)
        {
            if (this.InvokeRequired)
            {
                DelegatePElementRElementProxy del = new DelegatePElementRElementProxy(this.InsertTLV);
                return this.Invoke(del, new object[] { element }) as Element;
            }

            Element result = null;

            if (this.SelectedModelItem == null)
            {
                // Unlike other lookups this one indexes the collection directly without a Contains
                // check.
                ViewModule generalModule = ViewModulesCollection.Instance[GeneralViewModuleName] as ViewModule;
                if (generalModule != null) { this.SelectedModelItem = new TLVModel(generalModule.NodeHelpers); }
            }

            TLVElement element2 = this.SelectedModelItem.Insert(element);
            
            if (element2 != null) { result = element2.Data; }
            if (this.TLVControl.Model == null) { this.TLVControl.Model = this.SelectedModelItem; }

            return result;
        }

        public void RemoveTLV(IElement element)
        {
            if (this.InvokeRequired)
            {
                object[] data = { element };
                this.Invoke(new Action<IElement>(this.RemoveTLV), data);
            }
            else
            {
                if (this.SelectedModelItem != null)
                {
                    TLVElement node = this.SelectedModelItem.FindNodeInFlatList(element);
                    
                    TreeNodeAdv parentTreeNodeAdv = null;
                    if (node != null)
                    {
                        // The scan finds the tree node of the element being removed and remembers
                        // its parent when the element has a model parent. That parent is selected
                        // once the node is gone; top-level elements leave the selection empty.
                        foreach (TreeNodeAdv treeNodeAdv in this.TLVControl.AllNodes)
                        {
                            TLVElement tlvElement = (TLVElement)treeNodeAdv.Tag;

                            if (tlvElement.Equals(node) && tlvElement.Parent != null)
                            {
                                parentTreeNodeAdv = treeNodeAdv.Parent;
                            }
                        }

                        // A parent about to lose its only child is collapsed first, so no expanded
                        // empty node remains.
                        if (node.Parent != null && node.Parent.Children.Count == 1)
                        {
                            this.TLVControl.FindNodeByTag(node.Parent).Collapse();
                        }

                        this.SelectedModelItem.RemoveNodesWithoutData(node);
                    }
                    else
                    {
                        // When the element is not in the model, only the parameterless
                        // RemoveNodesWithoutData runs. The selection is then cleared, because no
                        // parent was found.
                        this.SelectedModelItem.RemoveNodesWithoutData();
                    }

                    this.mTreeListView.SelectedNode = parentTreeNodeAdv;
                }
            }
        }

        /// <summary>
        /// The guard is held during the model's cascade update, so selection changes it causes do
        /// not reach the facade. The model is bound to the control afterwards if it was not bound
        /// yet.
        /// </summary>
        public void UpdateCascadeTLV(IElement element)
        {
            if (this.InvokeRequired)
            {
                object[] data = { element };
                this.Invoke(new Action<IElement>(this.UpdateCascadeTLV), data);
                return;
            }
            else
            {
                try
                {
                    StopUpdateData = true;
                    if (this.SelectedModelItem != null)
                    {
                        this.SelectedModelItem.UpdateCascadeTLVLT(element);
                    }
                }
                finally
                {
                    StopUpdateData = false;
                }
            }

            if (this.TLVControl.Model == null) { this.TLVControl.Model = this.SelectedModelItem; }
        }

        /// <summary>
        /// Nothing happens for a null element or one the model does not contain. Expansion state is
        /// saved around Refresh as in the rename handler. The previous selection is then looked up
        /// again by its model element and re-selected, if its node still exists.
        /// </summary>
        public void UpdateTLV(IElement element)
        {
            if (this.InvokeRequired)
            {
                object[] data = { element };
                this.Invoke(new Action<IElement>(this.UpdateTLV), data);
            }
            else
            {
                var selectedNodeTreeNodeAdv = this.mTreeListView.SelectedNode;
                if (element == null || this.SelectedModelItem.FindNodeInFlatList(element) == null) { return; }
                var updatedNode = this.SelectedModelItem.FindNodeInFlatList(element);
                this.UpdateElementsBasedOnControlNodes(updatedNode, this.TLVControl.FindNodeByTag(updatedNode));
                
                this.SelectedModelItem.Refresh(element, true);
                this.UpdateControlNodesBasedOnElements(this.TLVControl.FindNodeByTag(updatedNode), updatedNode);

                if (selectedNodeTreeNodeAdv != null)
                {
                    var selectedNodeTreeNode = this.SelectedModelItem.FindNodeInFlatList(((TLVElement)selectedNodeTreeNodeAdv.Tag).Data.Data);
                    var selectedNodeInExplorer = this.mTreeListView.FindNodeByTag(selectedNodeTreeNode);
                    if (selectedNodeInExplorer != null)
                    {
                        this.mTreeListView.SelectedNode = selectedNodeInExplorer;
                    }
                }
            }
        }

        public void RefreshTLV(IElement element)
        {
            if (this.InvokeRequired)
            {
                object[] data = { element };
                this.Invoke(new Action<IElement>(this.RefreshTLV), data);
            }
            else
            {
                if (this.SelectedModelItem != null)
                {
                    this.SelectedModelItem.Refresh(element, true);
                }
            }
        }

        /// <summary>
        /// Copies expand/collapse state from the control into the model, depth first. Children are
        /// paired by index, so the control node must have at least as many children, in the same
        /// order, as the model element.
        /// </summary>
        public void UpdateElementsBasedOnControlNodes(TLVElement element, TreeNodeAdv node)
        {
            element.IsExpanded = node.IsExpanded;
            for (int i = 0 ; i < element.Children.Count ; ++i)
            {
                this.UpdateElementsBasedOnControlNodes(element.Children[i], node.Children[i]);
            }
        }

        /// <summary>
        /// Applies the saved flags to the control, expanding or collapsing each node before its
        /// children. Each flag is then reset to false, so the saved state is consumed once. For
        /// example, an expanded A with a collapsed child B ends with A open, B closed and both
        /// flags false.
        /// </summary>
        public void UpdateControlNodesBasedOnElements(TreeNodeAdv node, TLVElement element)
        {
            if (element.IsExpanded)
            {
                node.Expand();
            }
            else
            {
                node.Collapse();
            }

            element.IsExpanded = false;
            for (int i = 0 ; i < element.Children.Count ; ++i)
            {
                this.UpdateControlNodesBasedOnElements(node.Children[i], element.Children[i]);
            }
        }

        /// <summary>
        /// Tree nodes are matched to the model node by reference, and each match is expanded. The
        /// method then selects that node and repaints. An element missing from the model leads to
        /// FindNodeByTag(null).
        /// </summary>
        public void ExpandTLV(IElement element)
        {
            if (this.InvokeRequired)
            {
                object[] data = { element };
                this.Invoke(new Action<IElement>(this.ExpandTLV), data);
                return;
            }

            TLVElement node = this.SelectedModelItem.FindNodeInFlatList(element);
            if (node != null)
            {
                foreach (TreeNodeAdv treeNodeAdv in this.TLVControl.AllNodes)
                {
                    TLVElement tlvElement = (TLVElement)treeNodeAdv.Tag;
                    if (tlvElement == node) { treeNodeAdv.Expand(); }
                }
            }

            this.mTreeListView.SelectedNode = this.mTreeListView.FindNodeByTag(node);
            this.mTreeListView.Refresh();
        }

        /// <summary>
        /// A null resource manager leaves every text unchanged. TabText mirrors Text so the docking
        /// tab matches the caption. Menu and button texts get a trailing "...", so a resource
        /// "Open" becomes "Open...". UpdateView then refreshes the tree.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null) { return; }

            this.Text = rm.GetString("StudioExplorer");
            this.TabText = this.Text;

            this.mNewSystemTSMI.Text = String.Format("{0}...", rm.GetString("NewSystem"));
            this.mOpenSystemTSMI.Text = String.Format("{0}...", rm.GetString("OpenSystem"));
            this.mImportSystemElementsTSMI.Text = String.Format("{0}...", rm.GetString("ImportSystemElements"));

            this.mNewSystemTSB.Text = String.Format("{0}...", rm.GetString("NewSystem"));
            this.mOpenSystemTSB.Text = String.Format("{0}...", rm.GetString("OpenSystem"));
            this.mImportSystemElementsTSB.Text = String.Format("{0}...", rm.GetString("ImportSystemElements"));

            this.UpdateView();
        }
        #endregion

        #region IPrintable implementation
        /// <summary>
        /// These flags report no custom printing and no data selection. The three ShowCustom dialog
        /// methods below are empty.
        /// </summary>
        public bool CustomPrintEnable
        {
            get { return false; }
        }

        public bool DataSelected
        {
            get { return false; }
        }

        /// <summary>
        /// Returns null while the control is missing or shows no items. Otherwise it returns the
        /// shared document with SelectedModelItem as its model.
        /// </summary>
        public PrintDocument PrintDocument
        {
            get
            {
                if (this.TLVControl == null)
                {
                    return null;
                }

                if (this.TLVControl.ItemCount <= 0)
                {
                    return null;
                }

                mPrintDocument.Model = SelectedModelItem;
                return mPrintDocument;
            }
        }

        /// <summary>
        /// Marshalled to the tree's thread. It returns null when the control has no model, the
        /// model is not a TLVModel, or the model has no Root.
        /// </summary>
        private TLVElement GetTLVNodeRootElement()
        {
            if (this.mTreeListView.InvokeRequired)
            {
                return this.mTreeListView.Invoke(new DelegatePvoidRTLVElement(this.GetTLVNodeRootElement)) as TLVElement;
            }

            if (this.TLVControl.Model != null)
            {
                TLVModel model = this.TLVControl.Model as TLVModel;
                if (model != null && model.Root != null)
                {
                    return model.Root;
                }
            }
            return null;
        }

        public void ShowCustomPageSetupDialog()
        {
        }

        public void ShowCustomPrintDialog()
        {
        }

        public void ShowCustomPrintPreviewDialog()
        {
        }
        #endregion

        #region IDisposable Methods
        /// <summary>
        /// Disposing frees the components container (tooltip and default context menu) and the
        /// three fonts. It also removes the six command invoker registrations made by the two
        /// Initialize methods. base.Dispose runs in finally even if a removal throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing)
                {
                    if (components != null) { components.Dispose(); }
                    if (BoldViewFont != null) { BoldViewFont.Dispose(); BoldViewFont = null; }
                    if (ItalicViewFont != null) { ItalicViewFont.Dispose(); ItalicViewFont = null; }
                    if (DefaultViewFont != null) { DefaultViewFont.Dispose(); DefaultViewFont = null; }

                    CommandManager.GetCommand("NodeNewStorage").InvokerRemove(this.mNewSystemTSB);
                    CommandManager.GetCommand("NodeAttachStorage").InvokerRemove(this.mOpenSystemTSB);
                    CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(this.mImportSystemElementsTSB);
                    CommandManager.GetCommand("NodeNewStorage").InvokerRemove(this.mNewSystemTSMI);
                    CommandManager.GetCommand("NodeAttachStorage").InvokerRemove(this.mOpenSystemTSMI);
                    CommandManager.GetCommand("NodeSystemImportSystemElements").InvokerRemove(this.mImportSystemElementsTSMI);
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Owns mToolTip and mDefaultContextMenu, so disposing it disposes both.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private ExplorerStartPanel mInfoPanel;
        private TLVControl mTreeListView;
        private TreeColumn NameColumn;
        private System.Windows.Forms.ToolTip mToolTip;
        /// <summary>
        /// The first panel holds the tree; the second holds mInfoSplitContainer. SetViewState
        /// collapses one or the other.
        /// </summary>
        private System.Windows.Forms.SplitContainer mSplitContainer;
        /// <summary>
        /// The first panel holds the progress panel and the second the start panel.
        /// </summary>
        private System.Windows.Forms.SplitContainer mInfoSplitContainer;
        private ExplorerProgressPanel mExplorerProgressPanel;
        private System.Windows.Forms.ToolStrip mToolStrip;
        private System.Windows.Forms.ContextMenuStrip mDefaultContextMenu;
        private System.Windows.Forms.ToolStrip mDefaultToolStrip;

        /// <summary>
        /// Builds the layout that SetViewState later toggles. The tree allows drops, uses single
        /// selection and has one unsortable name column.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PanelExplorer));
            this.mToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.mSplitContainer = new System.Windows.Forms.SplitContainer();
            this.mTreeListView = new TLVControl();
            this.NameColumn = new TreeColumn();
            this.mInfoSplitContainer = new System.Windows.Forms.SplitContainer();
            this.mExplorerProgressPanel = new ExplorerProgressPanel();
            this.mInfoPanel = new ExplorerStartPanel();
            this.mToolStrip = new System.Windows.Forms.ToolStrip();
            this.mSplitContainer.Panel1.SuspendLayout();
            this.mSplitContainer.Panel2.SuspendLayout();
            this.mSplitContainer.SuspendLayout();
            this.mInfoSplitContainer.Panel1.SuspendLayout();
            this.mInfoSplitContainer.Panel2.SuspendLayout();
            this.mInfoSplitContainer.SuspendLayout();
            this.SuspendLayout();
            // 
            // mToolTip
            // 
            this.mToolTip.AutomaticDelay = 0;
            this.mToolTip.ShowAlways = true;
            // 
            // mSplitContainer
            // 
            this.mSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSplitContainer.Location = new System.Drawing.Point(0, 25);
            this.mSplitContainer.Name = "mSplitContainer";
            this.mSplitContainer.Panel1.Controls.Add(this.mTreeListView);
            this.mSplitContainer.Panel2.Controls.Add(this.mInfoSplitContainer);
            this.mSplitContainer.Size = new System.Drawing.Size(774, 584);
            this.mSplitContainer.SplitterDistance = 375;
            this.mSplitContainer.TabIndex = 2;
            // 
            // mTreeListView
            // 
            this.mTreeListView.AllowDrop = true;
            this.mTreeListView.Columns.Add(this.NameColumn);
            this.mTreeListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTreeListView.FullRowSelect = false;
            this.mTreeListView.HideSelection = false;
            this.mTreeListView.Location = new System.Drawing.Point(23, 73);
            this.mTreeListView.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.mTreeListView.Name = "mTreeListView";
            this.mTreeListView.ShowPlusMinus = true;
            this.mTreeListView.Font = new System.Drawing.Font(FontName, 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTreeListView.Size = new System.Drawing.Size(808, 191);
            this.mTreeListView.TabIndex = 27;
            this.mTreeListView.ToogleNodeOnMouseDoubleClick = true;
            this.mTreeListView.ShowNodeToolTips = true;
            this.mTreeListView.SelectionMode = TreeSelectionMode.Single;
            // 
            // NameColumn
            // 
            this.NameColumn.Text = "Model";
            this.NameColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.NameColumn.Sortable = false;
            // 
            // mInfoSplitContainer
            // 
            this.mInfoSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoSplitContainer.Location = new System.Drawing.Point(0, 0);
            this.mInfoSplitContainer.Name = "mInfoSplitContainer";
            this.mInfoSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.mInfoSplitContainer.Panel1.Controls.Add(this.mExplorerProgressPanel);
            this.mInfoSplitContainer.Panel1.Padding = new System.Windows.Forms.Padding(1);
            this.mInfoSplitContainer.Panel2.Controls.Add(this.mInfoPanel);
            this.mInfoSplitContainer.Panel2.Padding = new System.Windows.Forms.Padding(1);
            this.mInfoSplitContainer.Size = new System.Drawing.Size(395, 584);
            this.mInfoSplitContainer.SplitterDistance = 292;
            this.mInfoSplitContainer.TabIndex = 1;
            // 
            // mExplorerProgressPanel
            // 
            this.mExplorerProgressPanel.BackColor = System.Drawing.Color.Snow;
            this.mExplorerProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mExplorerProgressPanel.Font = new System.Drawing.Font(FontName, 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mExplorerProgressPanel.Location = new System.Drawing.Point(1, 1);
            this.mExplorerProgressPanel.Name = "mExplorerProgressPanel";
            this.mExplorerProgressPanel.Size = new System.Drawing.Size(393, 290);
            this.mExplorerProgressPanel.TabIndex = 1;
            // 
            // mInfoPanel
            // 
            this.mInfoPanel.BackColor = System.Drawing.Color.Snow;
            this.mInfoPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoPanel.Font = new System.Drawing.Font(FontName, 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mInfoPanel.Location = new System.Drawing.Point(1, 1);
            this.mInfoPanel.Name = "mInfoPanel";
            this.mInfoPanel.Size = new System.Drawing.Size(393, 286);
            this.mInfoPanel.TabIndex = 0;
            // 
            // mToolStrip
            // 
            this.mToolStrip.Font = new System.Drawing.Font(FontName, 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mToolStrip.Location = new System.Drawing.Point(0, 0);
            this.mToolStrip.Name = "mToolStrip";
            this.mToolStrip.Size = new System.Drawing.Size(774, 25);
            this.mToolStrip.TabIndex = 0;
            this.mToolStrip.Text = "Explorer";
            // 
            // PanelExplorer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(774, 609);
            this.Controls.Add(this.mSplitContainer);
            this.Controls.Add(this.mToolStrip);
            this.Font = new System.Drawing.Font(FontName, 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.HideOnClose = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "PanelExplorer";
            this.ShowHint = WinFormsUI.Docking.DockState.DockLeft;
            this.TabText = "Studio Explorer";
            this.Text = "Studio Explorer";
            this.mSplitContainer.Panel1.ResumeLayout(false);
            this.mSplitContainer.Panel2.ResumeLayout(false);
            this.mSplitContainer.ResumeLayout(false);
            this.mInfoSplitContainer.Panel1.ResumeLayout(false);
            this.mInfoSplitContainer.Panel2.ResumeLayout(false);
            this.mInfoSplitContainer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        #region Delegates
        /// <summary>
        /// Typed delegates let Control.Invoke return values: one for InsertTLV, and one for the
        /// parameterless selected-node and root-element getters.
        /// </summary>
        private delegate Element DelegatePElementRElementProxy(IElement element);

        private delegate TLVElement DelegatePvoidRTLVElement();
        #endregion
    }
}
