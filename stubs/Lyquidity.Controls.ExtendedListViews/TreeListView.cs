// Stand-in for the Lyquidity ExtendedListViews tree list control (not served): a TreeView whose rows
// show the node text followed by its sub-item texts, column by column.
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Lyquidity.Controls.ExtendedListViews
{
    public enum ColumnScaleStyle { Slide, Spring }

    public class ToggleColumnHeader
    {
        public bool Hovered { get; set; }
        public Image Image { get; set; }
        public int Index { get; set; }
        public bool Pressed { get; set; }
        public ColumnScaleStyle ScaleStyle { get; set; }
        public bool Selected { get; set; }
        public string Text { get; set; }
        public HorizontalAlignment TextAlign { get; set; }
        public bool Visible { get; set; }
        public int Width { get; set; }
    }

    public class ToggleColumnHeaderCollection : CollectionBase
    {
        public ToggleColumnHeader this[int index] { get { return (ToggleColumnHeader)List[index]; } }
        public void AddRange(ToggleColumnHeader[] headers) { foreach (ToggleColumnHeader h in headers) List.Add(h); }
    }

    public class ContainerSubListViewItem
    {
        public ContainerSubListViewItem(string text) { Text = text; }
        public string Text { get; set; }
    }

    public class ContainerSubListViewItemCollection : CollectionBase
    {
        private readonly TreeListNode mOwner;
        internal ContainerSubListViewItemCollection(TreeListNode owner) { mOwner = owner; }
        public ContainerSubListViewItem this[int index] { get { return (ContainerSubListViewItem)List[index]; } }
        public void Add(ContainerSubListViewItem item) { List.Add(item); mOwner.UpdateText(); }
        public void Add(string text) { Add(new ContainerSubListViewItem(text)); }
    }

    public class TreeListNode
    {
        internal readonly TreeNode Node = new TreeNode();
        private string mText;

        public TreeListNode()
        {
            Node.Tag = this;
            SubItems = new ContainerSubListViewItemCollection(this);
            Nodes = new TreeListNodeCollection(Node.Nodes);
        }

        public string Text
        {
            get { return mText; }
            set { mText = value; UpdateText(); }
        }

        public object Tag { get; set; }
        public ContainerSubListViewItemCollection SubItems { get; private set; }
        public TreeListNodeCollection Nodes { get; private set; }
        public int ImageIndex { get { return Node.ImageIndex; } set { Node.ImageIndex = value; Node.SelectedImageIndex = value; } }
        public int StateImageIndex { get; set; }

        public bool IsExpanded
        {
            get { return Node.IsExpanded; }
            set { if (value) Node.Expand(); else Node.Collapse(); }
        }

        public void Toggle() { Node.Toggle(); }

        internal void UpdateText()
        {
            string text = mText ?? string.Empty;
            foreach (ContainerSubListViewItem item in SubItems)
                text += "    " + item.Text;
            Node.Text = text;
        }
    }

    public class TreeListNodeCollection : IEnumerable
    {
        private readonly TreeNodeCollection mNodes;
        internal TreeListNodeCollection(TreeNodeCollection nodes) { mNodes = nodes; }

        public int Count { get { return mNodes.Count; } }

        /// <summary>
        /// The nodes at every level.
        /// </summary>
        public int TotalCount
        {
            get
            {
                int count = 0;
                foreach (TreeListNode node in this)
                    count += 1 + node.Nodes.TotalCount;
                return count;
            }
        }

        public TreeListNode this[int index] { get { return (TreeListNode)mNodes[index].Tag; } }
        public void Add(TreeListNode node) { mNodes.Add(node.Node); }
        public void Clear() { mNodes.Clear(); }

        public IEnumerator GetEnumerator()
        {
            foreach (TreeNode node in mNodes)
                yield return node.Tag;
        }
    }

    public class SelectedTreeListNodeCollection : CollectionBase
    {
        public TreeListNode this[int index] { get { return (TreeListNode)List[index]; } }
        internal void Set(TreeListNode node) { List.Clear(); if (node != null) List.Add(node); }
    }

    public class TreeListView : UserControl
    {
        private readonly TreeView mTree = new TreeView { Dock = DockStyle.Fill, HideSelection = false, FullRowSelect = true };

        public event EventHandler SelectedItemChanged;
        public event EventHandler NodeDoubleClicked;

        public TreeListView()
        {
            Controls.Add(mTree);
            Nodes = new TreeListNodeCollection(mTree.Nodes);
            Columns = new ToggleColumnHeaderCollection();
            SelectedNodes = new SelectedTreeListNodeCollection();
            mTree.AfterSelect += (s, e) =>
            {
                SelectedNodes.Set(e.Node == null ? null : (TreeListNode)e.Node.Tag);
                if (SelectedItemChanged != null) SelectedItemChanged(this, EventArgs.Empty);
            };
            mTree.NodeMouseDoubleClick += (s, e) => { if (NodeDoubleClicked != null) NodeDoubleClicked(this, EventArgs.Empty); };
        }

        public TreeListNodeCollection Nodes { get; private set; }
        public ToggleColumnHeaderCollection Columns { get; private set; }
        public SelectedTreeListNodeCollection SelectedNodes { get; private set; }

        public ImageList SmallImageList { get { return mTree.ImageList; } set { mTree.ImageList = value; } }
        public ImageList StateImageList { get; set; }
        public bool ShowLines { get { return mTree.ShowLines; } set { mTree.ShowLines = value; } }
        public bool ShowRootLines { get { return mTree.ShowRootLines; } set { mTree.ShowRootLines = value; } }
        public bool HideSelection { get { return mTree.HideSelection; } set { mTree.HideSelection = value; } }
        public bool LabelEdit { get { return mTree.LabelEdit; } set { mTree.LabelEdit = value; } }
        public int ItemHeight { get { return mTree.ItemHeight; } set { mTree.ItemHeight = value; } }
        public bool CaptureFocusClick { get; set; }
        public Color ColumnSortColor { get; set; }
        public Color ColumnTrackColor { get; set; }
        public Color GridLineColor { get; set; }
        public bool GridLines { get; set; }
        public ContextMenu HeaderMenu { get; set; }
        public ContextMenu ItemMenu { get; set; }
        public Color RowSelectColor { get; set; }
        public Color RowSelectNoFocusColor { get; set; }
        public Color RowTrackColor { get; set; }
        public bool VisualStyles { get; set; }

        public void BeginUpdate() { mTree.BeginUpdate(); }
        public void EndUpdate() { mTree.EndUpdate(); }

        /// <summary>
        /// Selects the first node (there is none: nothing).
        /// </summary>
        public void SelectFirstNode()
        {
            if (mTree.Nodes.Count > 0)
                mTree.SelectedNode = mTree.Nodes[0];
        }
    }
}
