using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Melrovex.TLV.Tree.NodeControls;

namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// Tree with columns: shows the nodes of an ITreeModel, each row drawn by the NodeControls
    /// in the Columns (or in one line without UseColumns). Expands, collapses, selects, edits
    /// cells and toggles check boxes.
    /// </summary>
    public class TreeListView : Control
    {
        #region Fields

        private const int HeaderMargin = 6;
        private const int PlusMinusSize = 9;

        private readonly TreeNodeAdv mRoot;
        private readonly TreeColumnCollection mColumns;
        private readonly NodeControlsCollection mNodeControls;
        private readonly List<TreeNodeAdv> mSelection = new List<TreeNodeAdv>();
        private readonly ReadOnlyCollection<TreeNodeAdv> mReadOnlySelection;
        private readonly List<TreeNodeAdv> mRows = new List<TreeNodeAdv>();
        private readonly VScrollBar mVScrollBar;
        private readonly HScrollBar mHScrollBar;
        private readonly ToolTip mToolTip;

        private ITreeModel mModel;
        private TreeNodeAdv mCurrentNode;
        private TreeNodeAdv mSelectionStart;
        private bool mRowsDirty = true;
        private int mUpdateCount;
        private int mSuspendSelectionEvent;
        private bool mSelectionChangedPending;
        private int mRowHeight = 16;
        private int mIndent = 19;
        private bool mUseColumns;
        private bool mAutoResizeColumns;
        private bool mShowVerticalScrollbar = true;
        private bool mShowHorizontalScrollbar = true;
        private int mFirstVisibleRow;
        private bool mVScrollNeeded;
        private bool mFittingColumns;
        private bool mShowLines = true;
        private bool mShowPlusMinus = true;
        private bool mFullRowSelect;
        private int mTreeViewMarginTop;
        private GridLineStyle mGridLineStyle;
        private BorderStyle mBorderStyle = BorderStyle.Fixed3D;
        private string mToolTipText;

        private Control mEditor;
        private EditableControl mEditorOwner;
        private TreeNodeAdv mEditorNode;
        private bool mHidingEditor;
        private readonly Timer mEditTimer;
        private EditableControl mPendingEditControl;

        private TreeColumn mResizingColumn;
        private int mResizeStartX;
        private int mResizeStartWidth;
        private Point mDragStart = Point.Empty;
        private TreeNodeAdv mMouseDownNode;

        private string mSearchText = string.Empty;
        private DateTime mLastKeyTime = DateTime.MinValue;

        #endregion

        #region Constructors

        public TreeListView()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer
                | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);

            mRoot = new TreeNodeAdv(this, null);
            mRoot.SetExpandedState(true);
            mColumns = new TreeColumnCollection(this);
            mNodeControls = new NodeControlsCollection(this);
            mReadOnlySelection = new ReadOnlyCollection<TreeNodeAdv>(mSelection);

            BackColor = SystemColors.Window;
            LineColor = SystemColors.ControlDark;
            DragDropMarkColor = Color.Black;

            mVScrollBar = new VScrollBar();
            mVScrollBar.Visible = false;
            mVScrollBar.ValueChanged += OnScrollBarValueChanged;
            mVScrollBar.Scroll += OnVScrollBarScroll;
            mHScrollBar = new HScrollBar();
            mHScrollBar.Visible = false;
            mHScrollBar.ValueChanged += OnScrollBarValueChanged;
            Controls.Add(mVScrollBar);
            Controls.Add(mHScrollBar);

            mToolTip = new ToolTip();
            mEditTimer = new Timer();
            mEditTimer.Interval = SystemInformation.DoubleClickTime;
            mEditTimer.Tick += OnEditTimerTick;
        }

        #endregion

        #region Events

        public event EventHandler SelectionChanged;

        public event EventHandler<TreeViewAdvEventArgs> Expanded;

        public event EventHandler<TreeViewAdvEventArgs> Collapsed;

        public event EventHandler<TreeNodeAdvMouseEventArgs> NodeMouseClick;

        public event EventHandler<TreeNodeAdvMouseEventArgs> NodeMouseDoubleClick;

        public event ItemDragEventHandler ItemDrag;

        public event EventHandler<TreeColumnEventArgs> ColumnWidthChanged;

        /// <summary>
        /// Raised when the user scrolls the rows (scroll bar or mouse wheel); NewValue is the
        /// first shown row.
        /// </summary>
        public event ScrollEventHandler VScroll;

        #endregion

        #region Properties

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ITreeModel Model
        {
            get { return mModel; }
            set
            {
                if (mModel == value)
                {
                    return;
                }

                HideEditor(false);
                if (mModel != null)
                {
                    mModel.NodesChanged -= OnModelNodesChanged;
                    mModel.NodesInserted -= OnModelNodesInserted;
                    mModel.NodesRemoved -= OnModelNodesRemoved;
                    mModel.StructureChanged -= OnModelStructureChanged;
                }

                mModel = value;
                if (mModel != null)
                {
                    mModel.NodesChanged += OnModelNodesChanged;
                    mModel.NodesInserted += OnModelNodesInserted;
                    mModel.NodesRemoved += OnModelNodesRemoved;
                    mModel.StructureChanged += OnModelStructureChanged;
                }

                mCurrentNode = null;
                mSelectionStart = null;
                bool hadSelection = mSelection.Count > 0;
                mSelection.Clear();
                ReadChildren(mRoot);
                OnStructureUpdated();
                if (hadSelection)
                {
                    OnSelectionChanged();
                }
            }
        }

        /// <summary>
        /// The invisible node above the top rows.
        /// </summary>
        [Browsable(false)]
        public TreeNodeAdv Root
        {
            get { return mRoot; }
        }

        /// <summary>
        /// Every node of the tree, parents before children.
        /// </summary>
        [Browsable(false)]
        public IEnumerable<TreeNodeAdv> AllNodes
        {
            get
            {
                Stack<TreeNodeAdv> stack = new Stack<TreeNodeAdv>();
                for (int i = mRoot.Children.Count - 1; i >= 0; i--)
                {
                    stack.Push(mRoot.Children[i]);
                }

                while (stack.Count > 0)
                {
                    TreeNodeAdv node = stack.Pop();
                    yield return node;
                    for (int i = node.Children.Count - 1; i >= 0; i--)
                    {
                        stack.Push(node.Children[i]);
                    }
                }
            }
        }

        public Collection<TreeColumn> Columns
        {
            get { return mColumns; }
        }

        public Collection<NodeControl> NodeControls
        {
            get { return mNodeControls; }
        }

        /// <summary>
        /// The number of rows shown (nodes whose parents are all expanded).
        /// </summary>
        [Browsable(false)]
        public int ItemCount
        {
            get { return Rows.Count; }
        }

        [Browsable(false)]
        public ReadOnlyCollection<TreeNodeAdv> SelectedNodes
        {
            get { return mReadOnlySelection; }
        }

        /// <summary>
        /// The first selected node. Setting it replaces the selection and scrolls to the node.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public TreeNodeAdv SelectedNode
        {
            get { return mSelection.Count > 0 ? mSelection[0] : null; }
            set
            {
                BeginSelectionUpdate();
                try
                {
                    ClearSelection();
                    if (value != null && value != mRoot)
                    {
                        SetNodeSelected(value, true);
                        mCurrentNode = value;
                        mSelectionStart = value;
                        EnsureVisible(value);
                    }
                    else
                    {
                        mCurrentNode = null;
                    }
                }
                finally
                {
                    EndSelectionUpdate();
                }
            }
        }

        /// <summary>
        /// The node with the keyboard focus, which the editor opens on.
        /// </summary>
        [Browsable(false)]
        public TreeNodeAdv CurrentNode
        {
            get { return mCurrentNode; }
        }

        [DefaultValue(TreeSelectionMode.Single)]
        public TreeSelectionMode SelectionMode { get; set; }

        [DefaultValue(false)]
        public bool UseColumns
        {
            get { return mUseColumns; }
            set
            {
                mUseColumns = value;
                OnColumnsChanged();
            }
        }

        [DefaultValue(false)]
        public bool FullRowSelect
        {
            get { return mFullRowSelect; }
            set
            {
                mFullRowSelect = value;
                Invalidate();
            }
        }

        [DefaultValue(GridLineStyle.None)]
        public GridLineStyle GridLineStyle
        {
            get { return mGridLineStyle; }
            set
            {
                mGridLineStyle = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Stretches the last visible column to the right edge of the control.
        /// </summary>
        public bool AutoResizeColumns
        {
            get { return mAutoResizeColumns; }
            set
            {
                mAutoResizeColumns = value;
                OnColumnsChanged();
            }
        }

        public Color LineColor { get; set; }

        public Color DragDropMarkColor { get; set; }

        public bool HighlightDropPosition { get; set; }

        /// <summary>
        /// Used for the tooltips of node controls that have no ToolTipProvider of their own.
        /// </summary>
        public IToolTipProvider DefaultToolTipProvider { get; set; }

        public bool ShowNodeToolTips { get; set; }

        [DefaultValue(true)]
        public bool ShowLines
        {
            get { return mShowLines; }
            set
            {
                mShowLines = value;
                Invalidate();
            }
        }

        [DefaultValue(true)]
        public bool ShowPlusMinus
        {
            get { return mShowPlusMinus; }
            set
            {
                mShowPlusMinus = value;
                OnColumnsChanged();
            }
        }

        public bool HideSelection { get; set; }

        /// <summary>
        /// When set, the Apps key does not open the ContextMenuStrip under the current node.
        /// </summary>
        public bool DisableDefaultAppKeyBehaviour { get; set; }

        /// <summary>
        /// Expands or collapses a node on a double click.
        /// </summary>
        public bool ToogleNodeOnMouseDoubleClick { get; set; }

        /// <summary>
        /// Space in pixels between the column header (or the top edge) and the first row.
        /// </summary>
        public int TreeViewMarginTop
        {
            get { return mTreeViewMarginTop; }
            set
            {
                mTreeViewMarginTop = Math.Max(0, value);
                OnColumnsChanged();
            }
        }

        [DefaultValue(true)]
        public bool ShowVerticalScrollbar
        {
            get { return mShowVerticalScrollbar; }
            set
            {
                mShowVerticalScrollbar = value;
                OnColumnsChanged();
            }
        }

        [DefaultValue(true)]
        public bool ShowHorizontalScrollbar
        {
            get { return mShowHorizontalScrollbar; }
            set
            {
                mShowHorizontalScrollbar = value;
                OnColumnsChanged();
            }
        }

        [DefaultValue(16)]
        public int RowHeight
        {
            get { return mRowHeight; }
            set
            {
                mRowHeight = Math.Max(1, value);
                OnColumnsChanged();
            }
        }

        /// <summary>
        /// Makes rows at least as high as the font needs.
        /// </summary>
        public bool AutoRowHeight { get; set; }

        [DefaultValue(19)]
        public int Indent
        {
            get { return mIndent; }
            set
            {
                mIndent = Math.Max(0, value);
                OnColumnsChanged();
            }
        }

        [DefaultValue(BorderStyle.Fixed3D)]
        public BorderStyle BorderStyle
        {
            get { return mBorderStyle; }
            set
            {
                mBorderStyle = value;
                OnColumnsChanged();
            }
        }

        private int ActualRowHeight
        {
            get { return AutoRowHeight ? Math.Max(mRowHeight, Font.Height + 2) : mRowHeight; }
        }

        private int BorderWidth
        {
            get { return mBorderStyle == BorderStyle.None ? 0 : (mBorderStyle == BorderStyle.FixedSingle ? 1 : 2); }
        }

        private int HeaderHeight
        {
            get { return mUseColumns ? Font.Height + HeaderMargin : 0; }
        }

        private int RowsTop
        {
            get { return BorderWidth + HeaderHeight + mTreeViewMarginTop; }
        }

        private Rectangle RowsArea
        {
            get
            {
                int width = ClientSize.Width - 2 * BorderWidth - (mVScrollBar.Visible ? mVScrollBar.Width : 0);
                int height = ClientSize.Height - RowsTop - BorderWidth - (mHScrollBar.Visible ? mHScrollBar.Height : 0);
                return new Rectangle(BorderWidth, RowsTop, Math.Max(0, width), Math.Max(0, height));
            }
        }

        private int FirstVisibleRow
        {
            get { return mFirstVisibleRow; }
        }

        private int OffsetX
        {
            get { return mHScrollBar.Visible ? mHScrollBar.Value : 0; }
        }

        private List<TreeNodeAdv> Rows
        {
            get
            {
                if (mRowsDirty)
                {
                    mRows.Clear();
                    AddRows(mRoot);
                    mRowsDirty = false;
                }

                return mRows;
            }
        }

        #endregion

        #region Public methods

        public void BeginUpdate()
        {
            mUpdateCount++;
            SuspendLayout();
        }

        public void EndUpdate()
        {
            if (mUpdateCount > 0)
            {
                mUpdateCount--;
            }

            ResumeLayout();
            if (mUpdateCount == 0)
            {
                OnStructureUpdated();
            }
        }

        public void ExpandAll()
        {
            SetExpandedAll(true);
        }

        public void CollapseAll()
        {
            SetExpandedAll(false);
        }

        public void ClearSelection()
        {
            if (mSelection.Count == 0)
            {
                return;
            }

            mSelection.Clear();
            OnSelectionChanged();
        }

        public TreePath GetPath(TreeNodeAdv node)
        {
            if (node == null || node == mRoot)
            {
                return new TreePath();
            }

            Stack<object> stack = new Stack<object>();
            while (node != null && node != mRoot)
            {
                stack.Push(node.Tag);
                node = node.Parent;
            }

            return new TreePath(stack.ToArray());
        }

        /// <summary>
        /// The node at the path, the Root for an empty path, null when there is none.
        /// </summary>
        public TreeNodeAdv FindNode(TreePath path)
        {
            if (path == null || path.IsEmpty())
            {
                return mRoot;
            }

            TreeNodeAdv node = mRoot;
            foreach (object tag in path.FullPath)
            {
                TreeNodeAdv found = null;
                foreach (TreeNodeAdv child in node.Children)
                {
                    if (Equals(child.Tag, tag))
                    {
                        found = child;
                        break;
                    }
                }

                if (found == null)
                {
                    return null;
                }

                node = found;
            }

            return node;
        }

        public TreeNodeAdv FindNodeByTag(object tag)
        {
            foreach (TreeNodeAdv node in AllNodes)
            {
                if (Equals(node.Tag, tag))
                {
                    return node;
                }
            }

            return null;
        }

        /// <summary>
        /// Expands the node's parents and scrolls just enough to show it.
        /// </summary>
        public void EnsureVisible(TreeNodeAdv node)
        {
            if (!ExpandParents(node))
            {
                return;
            }

            int row = Rows.IndexOf(node);
            int visible = VisibleRowCount;
            if (row < FirstVisibleRow)
            {
                SetFirstVisibleRow(row);
            }
            else if (row >= FirstVisibleRow + visible)
            {
                SetFirstVisibleRow(row - visible + 1);
            }
        }

        /// <summary>
        /// Expands the node's parents and scrolls the node to the top.
        /// </summary>
        /// <summary>
        /// The index of the first shown row.
        /// </summary>
        public int GetVScrollBarPosition()
        {
            return mFirstVisibleRow;
        }

        /// <summary>
        /// Scrolls so that the row with this index is the first shown, as far as the rows allow.
        /// </summary>
        public void SetVScrollPosition(int position)
        {
            SetFirstVisibleRow(position);
        }

        public void ScrollTo(TreeNodeAdv node)
        {
            if (ExpandParents(node))
            {
                SetFirstVisibleRow(Rows.IndexOf(node));
            }
        }

        /// <summary>
        /// The visible node at a point in client coordinates, or null.
        /// </summary>
        public TreeNodeAdv GetNodeAt(Point point)
        {
            Rectangle area = RowsArea;
            if (!area.Contains(point))
            {
                return null;
            }

            int row = FirstVisibleRow + (point.Y - area.Top) / ActualRowHeight;
            return row >= 0 && row < Rows.Count ? Rows[row] : null;
        }

        /// <summary>
        /// The row rectangle of a node in client coordinates (empty when it is not shown).
        /// </summary>
        public Rectangle GetNodeBound(TreeNodeAdv node)
        {
            int row = Rows.IndexOf(node);
            if (row < 0)
            {
                return Rectangle.Empty;
            }

            return GetRowBounds(row);
        }

        /// <summary>
        /// Widens or narrows the column to its header and the content of the shown rows.
        /// </summary>
        public void AutoResizeColum(TreeColumn column)
        {
            if (column == null || !mColumns.Contains(column))
            {
                return;
            }

            using (Graphics graphics = CreateGraphics())
            {
                int width = Size.Ceiling(graphics.MeasureString(column.Text ?? string.Empty, Font)).Width + 2 * HeaderMargin;
                DrawContext context = CreateDrawContext(graphics);
                foreach (TreeNodeAdv node in Rows)
                {
                    int x = GetContentStart(node, column);
                    foreach (NodeControl control in GetControls(column))
                    {
                        x += control.LeftMargin + control.MeasureSize(node, context).Width;
                    }

                    width = Math.Max(width, x + 2);
                }

                column.Width = width;
            }
        }

        #endregion

        #region Internal methods

        internal bool IsNodeSelected(TreeNodeAdv node)
        {
            return mSelection.Contains(node);
        }

        internal void SetNodeSelected(TreeNodeAdv node, bool value)
        {
            if (node == mRoot || value == mSelection.Contains(node))
            {
                return;
            }

            if (value)
            {
                if (SelectionMode == TreeSelectionMode.Single)
                {
                    mSelection.Clear();
                }

                mSelection.Add(node);
                if (mCurrentNode == null)
                {
                    mCurrentNode = node;
                }
            }
            else
            {
                mSelection.Remove(node);
            }

            OnSelectionChanged();
        }

        internal void SetExpanded(TreeNodeAdv node, bool value)
        {
            HideEditor(true);
            node.SetExpandedState(value);
            if (!value)
            {
                RemoveHiddenFromSelection(node);
            }

            OnStructureUpdated();
            if (value)
            {
                OnExpanded(node);
            }
            else
            {
                OnCollapsed(node);
            }
        }

        internal void OnColumnsChanged()
        {
            OnStructureUpdated();
        }

        internal void OnColumnWidthChanged(TreeColumn column)
        {
            OnStructureUpdated();
            if (ColumnWidthChanged != null)
            {
                ColumnWidthChanged(this, new TreeColumnEventArgs(column));
            }
        }

        internal EditorContext CreateEditorContext(TreeNodeAdv node, NodeControl control)
        {
            int row = Rows.IndexOf(node);
            if (row < 0)
            {
                return null;
            }

            EnsureVisible(node);
            using (Graphics graphics = CreateGraphics())
            {
                DrawContext drawContext = CreateDrawContext(graphics);
                foreach (KeyValuePair<NodeControl, Rectangle> cell in GetCells(node, GetRowBounds(Rows.IndexOf(node)), drawContext))
                {
                    if (cell.Key == control)
                    {
                        drawContext.Bounds = cell.Value;
                        EditorContext context = new EditorContext();
                        context.Bounds = cell.Value;
                        context.DrawContext = drawContext;
                        return context;
                    }
                }
            }

            return null;
        }

        internal void DisplayEditor(Control editor, EditableControl owner, TreeNodeAdv node)
        {
            HideEditor(true);
            mEditor = editor;
            mEditorOwner = owner;
            mEditorNode = node;
            editor.KeyDown += OnEditorKeyDown;
            editor.LostFocus += OnEditorLostFocus;
            Controls.Add(editor);
            editor.BringToFront();
            editor.Focus();
            Invalidate();
        }

        internal void HideEditor(bool applyChanges)
        {
            mEditTimer.Stop();
            if (mEditor == null || mHidingEditor)
            {
                return;
            }

            mHidingEditor = true;
            try
            {
                Control editor = mEditor;
                if (applyChanges)
                {
                    mEditorOwner.ApplyChanges(mEditorNode, editor);
                }

                editor.KeyDown -= OnEditorKeyDown;
                editor.LostFocus -= OnEditorLostFocus;
                if (editor.Focused || editor.ContainsFocus)
                {
                    Focus();
                }

                mEditor = null;
                mEditorOwner = null;
                mEditorNode = null;
                Controls.Remove(editor);
                editor.Dispose();
            }
            finally
            {
                mHidingEditor = false;
            }

            Invalidate();
        }

        #endregion

        #region Model

        private void ReadChildren(TreeNodeAdv parent)
        {
            foreach (TreeNodeAdv child in new List<TreeNodeAdv>(parent.Children))
            {
                parent.RemoveChild(child);
            }

            if (mModel == null)
            {
                return;
            }

            IEnumerable items = mModel.GetChildren(GetPath(parent));
            if (items == null)
            {
                return;
            }

            foreach (object item in items)
            {
                AddNode(parent, item, -1);
            }
        }

        /// <summary>
        /// Adds a node for the model object and reads its whole subtree.
        /// </summary>
        private void AddNode(TreeNodeAdv parent, object tag, int index)
        {
            TreeNodeAdv node = new TreeNodeAdv(this, tag);
            parent.AddChild(node, index);
            node.IsLeaf = mModel.IsLeaf(GetPath(node));
            if (!node.IsLeaf)
            {
                ReadChildren(node);
            }
        }

        private void OnModelStructureChanged(object sender, TreePathEventArgs e)
        {
            TreeNodeAdv node = FindNode(e.Path);
            if (node == null)
            {
                return;
            }

            HideEditor(false);
            HashSet<object> expanded = new HashSet<object>();
            HashSet<object> selected = new HashSet<object>();
            object current = mCurrentNode == null ? null : mCurrentNode.Tag;
            CollectState(node, expanded, selected);

            ReadChildren(node);
            if (node != mRoot)
            {
                node.IsLeaf = mModel.IsLeaf(GetPath(node));
            }

            int selectionCount = mSelection.Count;
            mSelection.RemoveAll(n => !IsInTree(n));
            RestoreState(node, expanded, selected, current);
            if (mCurrentNode != null && !IsInTree(mCurrentNode))
            {
                mCurrentNode = null;
            }

            OnStructureUpdated();
            if (selectionCount != mSelection.Count || selected.Count > 0)
            {
                OnSelectionChanged();
            }
        }

        private void OnModelNodesInserted(object sender, TreeModelEventArgs e)
        {
            TreeNodeAdv parent = FindNode(e.Path);
            if (parent == null)
            {
                return;
            }

            for (int i = 0; i < e.Children.Length; i++)
            {
                int index = e.Indices != null && i < e.Indices.Length ? e.Indices[i] : -1;
                AddNode(parent, e.Children[i], index);
            }

            parent.IsLeaf = false;
            OnStructureUpdated();
        }

        private void OnModelNodesRemoved(object sender, TreeModelEventArgs e)
        {
            TreeNodeAdv parent = FindNode(e.Path);
            if (parent == null)
            {
                return;
            }

            HideEditor(false);
            List<TreeNodeAdv> removed = new List<TreeNodeAdv>();
            foreach (TreeNodeAdv child in parent.Children)
            {
                if (Array.IndexOf(e.Children, child.Tag) >= 0)
                {
                    removed.Add(child);
                }
            }

            foreach (TreeNodeAdv child in removed)
            {
                parent.RemoveChild(child);
            }

            int selectionCount = mSelection.Count;
            mSelection.RemoveAll(n => !IsInTree(n));
            if (mCurrentNode != null && !IsInTree(mCurrentNode))
            {
                mCurrentNode = null;
            }

            OnStructureUpdated();
            if (selectionCount != mSelection.Count)
            {
                OnSelectionChanged();
            }
        }

        private void OnModelNodesChanged(object sender, TreeModelEventArgs e)
        {
            Invalidate();
        }

        private void CollectState(TreeNodeAdv node, HashSet<object> expanded, HashSet<object> selected)
        {
            foreach (TreeNodeAdv child in node.Children)
            {
                if (child.Tag == null)
                {
                    continue;
                }

                if (child.IsExpanded)
                {
                    expanded.Add(child.Tag);
                }

                if (mSelection.Contains(child))
                {
                    selected.Add(child.Tag);
                }

                CollectState(child, expanded, selected);
            }
        }

        private void RestoreState(TreeNodeAdv node, HashSet<object> expanded, HashSet<object> selected, object current)
        {
            foreach (TreeNodeAdv child in node.Children)
            {
                if (child.Tag != null)
                {
                    child.SetExpandedState(expanded.Contains(child.Tag));
                    if (selected.Contains(child.Tag))
                    {
                        mSelection.Add(child);
                    }

                    if (current != null && Equals(current, child.Tag))
                    {
                        mCurrentNode = child;
                    }
                }

                RestoreState(child, expanded, selected, current);
            }
        }

        private bool IsInTree(TreeNodeAdv node)
        {
            while (node != null && node != mRoot)
            {
                node = node.Parent;
            }

            return node == mRoot;
        }

        #endregion

        #region Layout

        private void AddRows(TreeNodeAdv node)
        {
            if (!node.IsExpanded)
            {
                return;
            }

            foreach (TreeNodeAdv child in node.Children)
            {
                mRows.Add(child);
                AddRows(child);
            }
        }

        private bool ExpandParents(TreeNodeAdv node)
        {
            if (node == null || node == mRoot || !IsInTree(node))
            {
                return false;
            }

            for (TreeNodeAdv parent = node.Parent; parent != null && parent != mRoot; parent = parent.Parent)
            {
                if (!parent.IsExpanded)
                {
                    parent.Expand();
                }
            }

            return true;
        }

        private void SetExpandedAll(bool value)
        {
            HideEditor(true);
            List<TreeNodeAdv> changed = new List<TreeNodeAdv>();
            foreach (TreeNodeAdv node in AllNodes)
            {
                if (node.IsExpanded != value && node.Children.Count > 0)
                {
                    node.SetExpandedState(value);
                    changed.Add(node);
                }
            }

            if (!value)
            {
                RemoveHiddenFromSelection(mRoot);
            }

            OnStructureUpdated();
            foreach (TreeNodeAdv node in changed)
            {
                if (value)
                {
                    OnExpanded(node);
                }
                else
                {
                    OnCollapsed(node);
                }
            }
        }

        private void RemoveHiddenFromSelection(TreeNodeAdv node)
        {
            int count = mSelection.Count;
            mSelection.RemoveAll(n => !IsShown(n));
            if (mCurrentNode != null && !IsShown(mCurrentNode))
            {
                mCurrentNode = null;
            }

            if (count != mSelection.Count)
            {
                OnSelectionChanged();
            }
        }

        private bool IsShown(TreeNodeAdv node)
        {
            for (TreeNodeAdv parent = node.Parent; parent != null; parent = parent.Parent)
            {
                if (!parent.IsExpanded)
                {
                    return false;
                }
            }

            return IsInTree(node);
        }

        private void OnStructureUpdated()
        {
            mRowsDirty = true;
            if (mUpdateCount > 0)
            {
                return;
            }

            FitLastColumn();
            UpdateScrollBars();
            Invalidate();
        }

        private int VisibleRowCount
        {
            get { return Math.Max(1, RowsArea.Height / ActualRowHeight); }
        }

        private int ContentWidth
        {
            get
            {
                int width = 0;
                foreach (TreeColumn column in mColumns)
                {
                    if (column.IsVisible)
                    {
                        width += column.Width;
                    }
                }

                return width;
            }
        }

        private void UpdateScrollBars()
        {
            if (mVScrollBar == null)
            {
                return;
            }

            int border = BorderWidth;
            int rowsHeight = ClientSize.Height - RowsTop - border;
            bool hScroll = mUseColumns && mShowHorizontalScrollbar && ContentWidth > ClientSize.Width - 2 * border;
            if (hScroll)
            {
                rowsHeight -= SystemInformation.HorizontalScrollBarHeight;
            }

            int visible = Math.Max(1, rowsHeight / ActualRowHeight);
            mVScrollNeeded = Rows.Count > visible;
            mFirstVisibleRow = Math.Max(0, Math.Min(mFirstVisibleRow, Rows.Count - visible));
            bool vScroll = mVScrollNeeded && mShowVerticalScrollbar;
            int width = ClientSize.Width - 2 * border - (vScroll ? SystemInformation.VerticalScrollBarWidth : 0);
            hScroll = hScroll && mShowHorizontalScrollbar && ContentWidth > width;

            mVScrollBar.Visible = vScroll;
            if (vScroll)
            {
                mVScrollBar.SetBounds(ClientSize.Width - border - SystemInformation.VerticalScrollBarWidth, border,
                    SystemInformation.VerticalScrollBarWidth, ClientSize.Height - 2 * border - (hScroll ? SystemInformation.HorizontalScrollBarHeight : 0));
                mVScrollBar.Minimum = 0;
                mVScrollBar.LargeChange = visible;
                mVScrollBar.SmallChange = 1;
                mVScrollBar.Maximum = Rows.Count - 1;
                mVScrollBar.Value = mFirstVisibleRow;
            }

            mHScrollBar.Visible = hScroll;
            if (hScroll)
            {
                mHScrollBar.SetBounds(border, ClientSize.Height - border - SystemInformation.HorizontalScrollBarHeight,
                    width, SystemInformation.HorizontalScrollBarHeight);
                mHScrollBar.Minimum = 0;
                mHScrollBar.LargeChange = Math.Max(1, width);
                mHScrollBar.SmallChange = 10;
                mHScrollBar.Maximum = ContentWidth - 1;
                if (mHScrollBar.Value > ContentWidth - width)
                {
                    mHScrollBar.Value = Math.Max(0, ContentWidth - width);
                }
            }
            else
            {
                mHScrollBar.Value = 0;
            }
        }

        private void FitLastColumn()
        {
            if (!mAutoResizeColumns || !mUseColumns || mFittingColumns)
            {
                return;
            }

            TreeColumn last = null;
            foreach (TreeColumn column in VisibleColumns)
            {
                last = column;
            }

            if (last == null)
            {
                return;
            }

            mFittingColumns = true;
            try
            {
                int width = ClientSize.Width - 2 * BorderWidth - (Rows.Count * ActualRowHeight > ClientSize.Height - RowsTop ? SystemInformation.VerticalScrollBarWidth : 0);
                last.Width = width - (ContentWidth - last.Width);
            }
            finally
            {
                mFittingColumns = false;
            }
        }

        private void SetFirstVisibleRow(int row)
        {
            UpdateScrollBars();
            int max = mVScrollNeeded ? Math.Max(0, Rows.Count - VisibleRowCount) : 0;
            row = Math.Max(0, Math.Min(row, max));
            if (row != mFirstVisibleRow)
            {
                HideEditor(true);
                mFirstVisibleRow = row;
                if (mVScrollBar.Visible)
                {
                    mVScrollBar.Value = row;
                }

                Invalidate();
            }
        }

        private Rectangle GetRowBounds(int row)
        {
            Rectangle area = RowsArea;
            int width = mUseColumns ? Math.Max(area.Width, ContentWidth) : area.Width;
            return new Rectangle(area.Left - OffsetX, area.Top + (row - FirstVisibleRow) * ActualRowHeight, width, ActualRowHeight);
        }

        private IEnumerable<TreeColumn> VisibleColumns
        {
            get
            {
                foreach (TreeColumn column in mColumns)
                {
                    if (column.IsVisible)
                    {
                        yield return column;
                    }
                }
            }
        }

        private TreeColumn FirstVisibleColumn
        {
            get
            {
                foreach (TreeColumn column in VisibleColumns)
                {
                    return column;
                }

                return null;
            }
        }

        private IEnumerable<NodeControl> GetControls(TreeColumn column)
        {
            foreach (NodeControl control in mNodeControls)
            {
                if (!mUseColumns || control.ParentColumn == column)
                {
                    yield return control;
                }
            }
        }

        /// <summary>
        /// Offset of the node controls inside the first column: the indent of the level plus the
        /// plus/minus box.
        /// </summary>
        private int GetContentStart(TreeNodeAdv node, TreeColumn column)
        {
            if (mUseColumns && column != FirstVisibleColumn)
            {
                return 0;
            }

            return (node.Level - 1) * mIndent + (mShowPlusMinus ? mIndent : 0);
        }

        /// <summary>
        /// The cell of each node control in a row.
        /// </summary>
        private IEnumerable<KeyValuePair<NodeControl, Rectangle>> GetCells(TreeNodeAdv node, Rectangle rowBounds, DrawContext context)
        {
            List<KeyValuePair<NodeControl, Rectangle>> cells = new List<KeyValuePair<NodeControl, Rectangle>>();
            if (mUseColumns)
            {
                int left = rowBounds.Left;
                foreach (TreeColumn column in VisibleColumns)
                {
                    AddCells(cells, node, GetControls(column), left + GetContentStart(node, column), left + column.Width, rowBounds, context);
                    left += column.Width;
                }
            }
            else
            {
                AddCells(cells, node, GetControls(null), rowBounds.Left + GetContentStart(node, null), -1, rowBounds, context);
            }

            return cells;
        }

        private static void AddCells(List<KeyValuePair<NodeControl, Rectangle>> cells, TreeNodeAdv node, IEnumerable<NodeControl> controls,
            int x, int right, Rectangle rowBounds, DrawContext context)
        {
            List<NodeControl> list = new List<NodeControl>(controls);
            for (int i = 0; i < list.Count; i++)
            {
                x += list[i].LeftMargin;
                context.Bounds = new Rectangle(x, rowBounds.Y, 0, rowBounds.Height);
                int width = list[i].MeasureSize(node, context).Width;
                if (right >= 0 && (i == list.Count - 1 || x + width > right))
                {
                    width = Math.Max(0, right - x);
                }

                cells.Add(new KeyValuePair<NodeControl, Rectangle>(list[i], new Rectangle(x, rowBounds.Y, width, rowBounds.Height)));
                x += width;
            }
        }

        private Rectangle GetPlusMinusBounds(TreeNodeAdv node, Rectangle rowBounds)
        {
            int x = rowBounds.Left + (node.Level - 1) * mIndent;
            return new Rectangle(x, rowBounds.Y, mIndent, rowBounds.Height);
        }

        private DrawContext CreateDrawContext(Graphics graphics)
        {
            DrawContext context = new DrawContext();
            context.Graphics = graphics;
            context.Font = Font;
            context.Enabled = Enabled;
            context.CurrentEditorOwner = mEditorOwner;
            return context;
        }

        private TreeColumn GetColumnAt(int x, out bool onBorder)
        {
            onBorder = false;
            int left = BorderWidth - OffsetX;
            foreach (TreeColumn column in VisibleColumns)
            {
                int right = left + column.Width;
                if (Math.Abs(x - right) <= 3)
                {
                    onBorder = true;
                    return column;
                }

                if (x >= left && x < right)
                {
                    return column;
                }

                left = right;
            }

            return null;
        }

        private NodeControl GetControlAt(TreeNodeAdv node, Point point)
        {
            using (Graphics graphics = CreateGraphics())
            {
                DrawContext context = CreateDrawContext(graphics);
                foreach (KeyValuePair<NodeControl, Rectangle> cell in GetCells(node, GetNodeBound(node), context))
                {
                    if (cell.Value.Contains(point))
                    {
                        return cell.Key;
                    }
                }
            }

            return null;
        }

        #endregion

        #region Painting

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics graphics = e.Graphics;
            graphics.Clear(BackColor);
            Rectangle area = RowsArea;
            DrawContext context = CreateDrawContext(graphics);
            int rowHeight = ActualRowHeight;
            List<TreeNodeAdv> rows = Rows;
            int last = Math.Min(rows.Count, FirstVisibleRow + area.Height / rowHeight + 2);

            graphics.SetClip(area);
            for (int row = FirstVisibleRow; row < last; row++)
            {
                DrawRow(graphics, context, rows[row], GetRowBounds(row));
            }

            if ((mGridLineStyle & GridLineStyle.Vertical) != 0 && mUseColumns)
            {
                using (Pen pen = new Pen(LineColor))
                {
                    int x = area.Left - OffsetX;
                    foreach (TreeColumn column in VisibleColumns)
                    {
                        x += column.Width;
                        graphics.DrawLine(pen, x - 1, area.Top, x - 1, area.Bottom);
                    }
                }
            }

            graphics.ResetClip();
            if (mUseColumns)
            {
                DrawHeader(graphics);
            }

            if (mBorderStyle == BorderStyle.FixedSingle)
            {
                ControlPaint.DrawBorder(graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            }
            else if (mBorderStyle == BorderStyle.Fixed3D)
            {
                ControlPaint.DrawBorder3D(graphics, ClientRectangle, Border3DStyle.Sunken);
            }

            base.OnPaint(e);
        }

        private void DrawRow(Graphics graphics, DrawContext context, TreeNodeAdv node, Rectangle rowBounds)
        {
            bool selected = mSelection.Contains(node);
            DrawSelectionMode mode = DrawSelectionMode.None;
            if (selected)
            {
                if (Focused)
                {
                    mode = mFullRowSelect ? DrawSelectionMode.FullRowSelect : DrawSelectionMode.Active;
                }
                else if (!HideSelection)
                {
                    mode = DrawSelectionMode.Inactive;
                }
            }

            if (mFullRowSelect && mode != DrawSelectionMode.None)
            {
                graphics.FillRectangle(mode == DrawSelectionMode.FullRowSelect ? SystemBrushes.Highlight : SystemBrushes.InactiveBorder, rowBounds);
            }

            if ((mGridLineStyle & GridLineStyle.Horizontal) != 0)
            {
                using (Pen pen = new Pen(LineColor))
                {
                    graphics.DrawLine(pen, rowBounds.Left, rowBounds.Bottom - 1, rowBounds.Right, rowBounds.Bottom - 1);
                }
            }

            DrawLinesAndPlusMinus(graphics, node, rowBounds);

            context.DrawSelection = mFullRowSelect && mode == DrawSelectionMode.Inactive ? DrawSelectionMode.None : mode;
            context.DrawFocus = Focused && node == mCurrentNode && !mFullRowSelect;
            foreach (KeyValuePair<NodeControl, Rectangle> cell in GetCells(node, rowBounds, context))
            {
                if (cell.Value.Width <= 0)
                {
                    continue;
                }

                context.Bounds = cell.Value;
                context.Font = Font;
                Region clip = graphics.Clip;
                graphics.IntersectClip(cell.Value);
                cell.Key.Draw(node, context);
                graphics.Clip = clip;
            }
        }

        private void DrawLinesAndPlusMinus(Graphics graphics, TreeNodeAdv node, Rectangle rowBounds)
        {
            if (mIndent == 0)
            {
                return;
            }

            Rectangle box = GetPlusMinusBounds(node, rowBounds);
            int midX = box.Left + mIndent / 2;
            int midY = box.Top + box.Height / 2;
            if (mShowLines)
            {
                using (Pen pen = new Pen(LineColor))
                {
                    pen.DashStyle = DashStyle.Dot;
                    bool isLast = node.Parent == null || node.Index == node.Parent.Children.Count - 1;
                    bool isFirstTop = node.Parent == mRoot && node.Index == 0;
                    graphics.DrawLine(pen, midX, isFirstTop ? midY : box.Top, midX, isLast ? midY : box.Bottom);
                    graphics.DrawLine(pen, midX, midY, box.Right, midY);
                    int x = midX;
                    for (TreeNodeAdv parent = node.Parent; parent != null && parent != mRoot; parent = parent.Parent)
                    {
                        x -= mIndent;
                        if (parent.Parent != null && parent.Index < parent.Parent.Children.Count - 1)
                        {
                            graphics.DrawLine(pen, x, box.Top, x, box.Bottom);
                        }
                    }
                }
            }

            if (mShowPlusMinus && node.CanExpand)
            {
                Rectangle sign = new Rectangle(midX - PlusMinusSize / 2, midY - PlusMinusSize / 2, PlusMinusSize - 1, PlusMinusSize - 1);
                graphics.FillRectangle(SystemBrushes.Window, sign);
                graphics.DrawRectangle(SystemPens.ControlDark, sign);
                graphics.DrawLine(SystemPens.ControlText, sign.Left + 2, midY, sign.Right - 2, midY);
                if (!node.IsExpanded)
                {
                    graphics.DrawLine(SystemPens.ControlText, midX, sign.Top + 2, midX, sign.Bottom - 2);
                }
            }
        }

        private void DrawHeader(Graphics graphics)
        {
            int border = BorderWidth;
            Rectangle header = new Rectangle(border, border, ClientSize.Width - 2 * border, HeaderHeight);
            graphics.SetClip(header);
            graphics.FillRectangle(SystemBrushes.Control, header);
            int x = border - OffsetX;
            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            {
                format.LineAlignment = StringAlignment.Center;
                format.Trimming = StringTrimming.EllipsisCharacter;
                foreach (TreeColumn column in VisibleColumns)
                {
                    Rectangle cell = new Rectangle(x, border, column.Width, HeaderHeight);
                    ControlPaint.DrawBorder3D(graphics, cell, Border3DStyle.RaisedInner);
                    Rectangle text = new Rectangle(cell.X + HeaderMargin / 2, cell.Y, Math.Max(0, cell.Width - HeaderMargin), cell.Height);
                    graphics.DrawString(column.Text ?? string.Empty, Font, SystemBrushes.ControlText, text, format);
                    if (column.SortOrder != SortOrder.None)
                    {
                        int cx = cell.Right - 10;
                        int cy = cell.Top + cell.Height / 2;
                        Point[] arrow = column.SortOrder == SortOrder.Ascending
                            ? new Point[] { new Point(cx - 4, cy + 2), new Point(cx + 4, cy + 2), new Point(cx, cy - 2) }
                            : new Point[] { new Point(cx - 4, cy - 2), new Point(cx + 4, cy - 2), new Point(cx, cy + 2) };
                        graphics.FillPolygon(SystemBrushes.ControlDark, arrow);
                    }

                    x += column.Width;
                }
            }

            graphics.ResetClip();
        }

        #endregion

        #region Mouse and keyboard

        protected override void OnMouseDown(MouseEventArgs e)
        {
            mEditTimer.Stop();
            if (!Focused)
            {
                Focus();
            }

            HideEditor(true);
            base.OnMouseDown(e);
            mMouseDownNode = null;
            mDragStart = Point.Empty;

            if (mUseColumns && e.Y < BorderWidth + HeaderHeight)
            {
                OnHeaderMouseDown(e);
                return;
            }

            TreeNodeAdv node = GetNodeAt(e.Location);
            if (node == null)
            {
                return;
            }

            Rectangle rowBounds = GetNodeBound(node);
            if (mShowPlusMinus && node.CanExpand && e.Button == MouseButtons.Left
                && GetPlusMinusBounds(node, rowBounds).Contains(e.Location)
                && (!mUseColumns || e.X < BorderWidth - OffsetX + (FirstVisibleColumn == null ? 0 : FirstVisibleColumn.Width)))
            {
                node.IsExpanded = !node.IsExpanded;
                return;
            }

            NodeControl control = GetControlAt(node, e.Location);
            if (control != null && control.OnMouseDown(node, e))
            {
                return;
            }

            bool wasOnlySelected = mSelection.Count == 1 && mSelection[0] == node && mCurrentNode == node;
            if (e.Button == MouseButtons.Left || !mSelection.Contains(node))
            {
                SelectOnClick(node, e.Button == MouseButtons.Left ? ModifierKeys : Keys.None);
            }

            mMouseDownNode = node;
            mDragStart = e.Location;

            EditableControl editable = control as EditableControl;
            if (e.Button == MouseButtons.Left && wasOnlySelected && editable != null && !editable.EditOnDlbClick
                && editable.IsEditable(node) && ModifierKeys == Keys.None)
            {
                mPendingEditControl = editable;
                mEditTimer.Start();
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (mResizingColumn != null)
            {
                mResizingColumn.Width = Math.Max(5, mResizeStartWidth + e.X - mResizeStartX);
                return;
            }

            if (mUseColumns && e.Button == MouseButtons.None && e.Y < BorderWidth + HeaderHeight)
            {
                bool onBorder;
                TreeColumn column = GetColumnAt(e.X, out onBorder);
                Cursor = onBorder ? Cursors.VSplit : Cursors.Default;
                SetToolTip(column == null || onBorder ? null : column.TooltipText);
                return;
            }

            Cursor = Cursors.Default;
            if (e.Button == MouseButtons.Left && mMouseDownNode != null && ItemDrag != null)
            {
                Size dragSize = SystemInformation.DragSize;
                if (Math.Abs(e.X - mDragStart.X) > dragSize.Width || Math.Abs(e.Y - mDragStart.Y) > dragSize.Height)
                {
                    mMouseDownNode = null;
                    mEditTimer.Stop();
                    ItemDrag(this, new ItemDragEventArgs(e.Button, new List<TreeNodeAdv>(mSelection).ToArray()));
                }

                return;
            }

            if (ShowNodeToolTips)
            {
                SetToolTip(GetNodeToolTip(e.Location));
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            mResizingColumn = null;
            mMouseDownNode = null;
            base.OnMouseUp(e);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            TreeNodeAdv node = GetNodeAt(e.Location);
            if (node != null && NodeMouseClick != null)
            {
                NodeMouseClick(this, new TreeNodeAdvMouseEventArgs(e, node, GetControlAt(node, e.Location)));
            }
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            mEditTimer.Stop();
            base.OnMouseDoubleClick(e);
            TreeNodeAdv node = GetNodeAt(e.Location);
            if (node == null)
            {
                return;
            }

            NodeControl control = GetControlAt(node, e.Location);
            TreeNodeAdvMouseEventArgs args = new TreeNodeAdvMouseEventArgs(e, node, control);
            if (NodeMouseDoubleClick != null)
            {
                NodeMouseDoubleClick(this, args);
            }

            if (args.Handled || e.Button != MouseButtons.Left || node.Tree != this || !IsInTree(node))
            {
                return;
            }

            EditableControl editable = control as EditableControl;
            if (editable != null && editable.EditOnDlbClick && editable.IsEditable(node))
            {
                mCurrentNode = node;
                editable.BeginEdit();
            }
            else if (ToogleNodeOnMouseDoubleClick && node.CanExpand)
            {
                node.IsExpanded = !node.IsExpanded;
            }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (mVScrollNeeded)
            {
                int old = mFirstVisibleRow;
                SetFirstVisibleRow(FirstVisibleRow - e.Delta / 120 * SystemInformation.MouseWheelScrollLines);
                if (old != mFirstVisibleRow && VScroll != null)
                {
                    VScroll(this, new ScrollEventArgs(ScrollEventType.ThumbPosition, old, mFirstVisibleRow, ScrollOrientation.VerticalScroll));
                }
            }
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up:
                case Keys.Down:
                case Keys.Left:
                case Keys.Right:
                case Keys.Home:
                case Keys.End:
                    return true;
            }

            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled)
            {
                return;
            }

            List<TreeNodeAdv> rows = Rows;
            TreeNodeAdv current = mCurrentNode != null && rows.Contains(mCurrentNode) ? mCurrentNode : null;
            int row = current == null ? -1 : rows.IndexOf(current);
            switch (e.KeyCode)
            {
                case Keys.Up:
                    MoveTo(rows, row < 0 ? 0 : row - 1, e.Modifiers);
                    break;
                case Keys.Down:
                    MoveTo(rows, row + 1, e.Modifiers);
                    break;
                case Keys.Home:
                    MoveTo(rows, 0, e.Modifiers);
                    break;
                case Keys.End:
                    MoveTo(rows, rows.Count - 1, e.Modifiers);
                    break;
                case Keys.Left:
                    if (current != null)
                    {
                        if (current.IsExpanded && current.CanExpand)
                        {
                            current.Collapse();
                        }
                        else if (current.Parent != null && current.Parent != mRoot)
                        {
                            SelectedNode = current.Parent;
                        }
                    }

                    break;
                case Keys.Right:
                    if (current != null && current.CanExpand)
                    {
                        if (!current.IsExpanded)
                        {
                            current.Expand();
                        }
                        else
                        {
                            SelectedNode = current.Children[0];
                        }
                    }

                    break;
                case Keys.F2:
                    if (current != null)
                    {
                        foreach (NodeControl control in mNodeControls)
                        {
                            EditableControl editable = control as EditableControl;
                            if (editable != null && editable.IsEditable(current))
                            {
                                editable.BeginEdit();
                                break;
                            }
                        }
                    }

                    break;
                case Keys.Apps:
                    if (!DisableDefaultAppKeyBehaviour && ContextMenuStrip != null)
                    {
                        Rectangle bounds = current == null ? Rectangle.Empty : GetNodeBound(current);
                        ContextMenuStrip.Show(this, new Point(bounds.Left, bounds.Bottom));
                        e.Handled = true;
                    }

                    break;
            }
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || char.IsControl(e.KeyChar))
            {
                return;
            }

            IncrementalSearch(e.KeyChar);
        }

        private void IncrementalSearch(char keyChar)
        {
            DateTime now = DateTime.Now;
            mSearchText = (now - mLastKeyTime).TotalMilliseconds > 1000 ? keyChar.ToString() : mSearchText + keyChar;
            mLastKeyTime = now;

            List<TreeNodeAdv> rows = Rows;
            int start = mCurrentNode == null ? 0 : Math.Max(0, rows.IndexOf(mCurrentNode));
            if (mSearchText.Length == 1)
            {
                start++;
            }

            for (int i = 0; i < rows.Count; i++)
            {
                TreeNodeAdv node = rows[(start + i) % rows.Count];
                foreach (NodeControl control in mNodeControls)
                {
                    BaseTextControl text = control as BaseTextControl;
                    if (text != null && text.IncrementalSearchEnabled
                        && text.GetLabel(node).StartsWith(mSearchText, StringComparison.CurrentCultureIgnoreCase))
                    {
                        SelectedNode = node;
                        return;
                    }
                }
            }
        }

        private void MoveTo(List<TreeNodeAdv> rows, int row, Keys modifiers)
        {
            if (rows.Count == 0)
            {
                return;
            }

            row = Math.Max(0, Math.Min(rows.Count - 1, row));
            SelectOnClick(rows[row], modifiers & Keys.Shift);
            EnsureVisible(rows[row]);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            Invalidate();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            Invalidate();
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            FitLastColumn();
            UpdateScrollBars();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            OnStructureUpdated();
        }

        private void OnHeaderMouseDown(MouseEventArgs e)
        {
            bool onBorder;
            TreeColumn column = GetColumnAt(e.X, out onBorder);
            if (column == null || e.Button != MouseButtons.Left)
            {
                return;
            }

            if (onBorder)
            {
                mResizingColumn = column;
                mResizeStartX = e.X;
                mResizeStartWidth = column.Width;
            }
            else if (column.Sortable)
            {
                column.SortOrder = column.SortOrder == SortOrder.Ascending ? SortOrder.Descending : SortOrder.Ascending;
            }
        }

        private void SelectOnClick(TreeNodeAdv node, Keys modifiers)
        {
            BeginSelectionUpdate();
            try
            {
                bool multi = SelectionMode != TreeSelectionMode.Single;
                if (multi && (modifiers & Keys.Control) == Keys.Control)
                {
                    node.IsSelected = !node.IsSelected;
                    mCurrentNode = node;
                    mSelectionStart = node;
                }
                else if (multi && (modifiers & Keys.Shift) == Keys.Shift && mSelectionStart != null && Rows.Contains(mSelectionStart))
                {
                    int from = Rows.IndexOf(mSelectionStart);
                    int to = Rows.IndexOf(node);
                    ClearSelection();
                    for (int i = Math.Min(from, to); i <= Math.Max(from, to); i++)
                    {
                        SetNodeSelected(Rows[i], true);
                    }

                    mCurrentNode = node;
                }
                else
                {
                    SelectedNode = node;
                }
            }
            finally
            {
                EndSelectionUpdate();
            }

            Invalidate();
        }

        private string GetNodeToolTip(Point point)
        {
            TreeNodeAdv node = GetNodeAt(point);
            if (node == null)
            {
                return null;
            }

            NodeControl control = GetControlAt(node, point);
            if (control == null)
            {
                return null;
            }

            IToolTipProvider provider = control.ToolTipProvider ?? DefaultToolTipProvider;
            return provider == null ? null : provider.GetToolTip(node, control);
        }

        private void SetToolTip(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                text = null;
            }

            if (text != mToolTipText)
            {
                mToolTipText = text;
                mToolTip.SetToolTip(this, text);
            }
        }

        private void OnEditTimerTick(object sender, EventArgs e)
        {
            mEditTimer.Stop();
            if (mPendingEditControl != null)
            {
                EditableControl control = mPendingEditControl;
                mPendingEditControl = null;
                control.BeginEdit();
            }
        }

        private void OnEditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                e.Handled = true;
                e.SuppressKeyPress = true;
                HideEditor(true);
            }
            else if (e.KeyCode == Keys.Escape)
            {
                e.Handled = true;
                e.SuppressKeyPress = true;
                HideEditor(false);
            }
        }

        private void OnEditorLostFocus(object sender, EventArgs e)
        {
            HideEditor(true);
        }

        private void OnScrollBarValueChanged(object sender, EventArgs e)
        {
            if (sender == mVScrollBar && mVScrollBar.Visible)
            {
                mFirstVisibleRow = mVScrollBar.Value;
            }

            HideEditor(true);
            Invalidate();
        }

        private void OnVScrollBarScroll(object sender, ScrollEventArgs e)
        {
            if (VScroll != null)
            {
                VScroll(this, new ScrollEventArgs(e.Type, e.OldValue, e.NewValue, ScrollOrientation.VerticalScroll));
            }
        }

        #endregion

        #region Event raising

        private void BeginSelectionUpdate()
        {
            mSuspendSelectionEvent++;
        }

        private void EndSelectionUpdate()
        {
            mSuspendSelectionEvent--;
            if (mSuspendSelectionEvent == 0 && mSelectionChangedPending)
            {
                mSelectionChangedPending = false;
                if (SelectionChanged != null)
                {
                    SelectionChanged(this, EventArgs.Empty);
                }
            }
        }

        protected virtual void OnSelectionChanged()
        {
            Invalidate();
            if (mSuspendSelectionEvent > 0)
            {
                mSelectionChangedPending = true;
            }
            else if (SelectionChanged != null)
            {
                SelectionChanged(this, EventArgs.Empty);
            }
        }

        protected virtual void OnExpanded(TreeNodeAdv node)
        {
            if (Expanded != null)
            {
                Expanded(this, new TreeViewAdvEventArgs(node));
            }
        }

        protected virtual void OnCollapsed(TreeNodeAdv node)
        {
            if (Collapsed != null)
            {
                Collapsed(this, new TreeViewAdvEventArgs(node));
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                Model = null;
                mEditTimer.Dispose();
                mToolTip.Dispose();
            }

            base.Dispose(disposing);
        }

        #endregion
    }
}
