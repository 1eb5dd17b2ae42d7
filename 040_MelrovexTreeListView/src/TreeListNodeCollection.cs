/*
 * Keeps each node's view and parent in step with the collection that holds it: inserting attaches
 * the node, removing or replacing detaches the old node, and clearing also removes the nodes'
 * rows. Attaching sets the view before the parent, because the parent setter may show the node and
 * showing needs a view.
 */
using System;
using System.Collections.ObjectModel;

namespace Melrovex.TreeListView {
    [Serializable]
    public class TreeListNodeCollection : Collection<TreeListNode> {
        private TreeListView mTreeListView;
        private TreeListNode mParent;

        public TreeListNode Parent {
            get { return mParent; }
            internal set { mParent = value; }
        }

        /// <summary>
        /// Pushes the view into every child, whose own setter pushes it further down, so a whole
        /// subtree follows its root.
        /// </summary>
        public TreeListView TreeListView {
            get { return mTreeListView; }
            internal set {
                mTreeListView = value;
                for (var i = 0; i < Count; i++) {
                    this[i].TreeListView = value;
                }
            }
        }

        public TreeListNodeCollection(TreeListView tlv, TreeListNode parent) {
            mParent = parent;
            mTreeListView = tlv;
        }

        protected override void InsertItem(int index, TreeListNode item) {
            InitializeItem(item);
            base.InsertItem(index, item);
        }

        protected override void RemoveItem(int index) {
            ReleaseItem(this[index]);
            base.RemoveItem(index);
        }

        protected override void SetItem(int index, TreeListNode item) {
            ReleaseItem(this[index]);
            InitializeItem(item);
            base.SetItem(index, item);
        }

        internal void InitializeItem(TreeListNode item) {
            item.TreeListView = TreeListView;
            item.Parent = Parent;
        }

        internal static void ReleaseItem(TreeListNode item) {
            // Clearing the view first turns the Show inside the Parent setter into a no-op.
            item.TreeListView = null;
            item.Parent = null;
        }

        protected override void ClearItems() {
            // Each cleared node's rows leave the list control before it is detached, so rows of
            // other collections stay.
            for (var i = 0; i < Count; i++) {
                this[i].Hide();
                ReleaseItem(this[i]);
            }
            base.ClearItems();
        }
    }
}
