using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// One row of a TreeListView, standing for one model object (Tag). The view's invisible Root
    /// is level 0; the top rows are level 1.
    /// </summary>
    public class TreeNodeAdv
    {
        private readonly TreeListView mTree;
        private readonly object mTag;
        private readonly List<TreeNodeAdv> mChildren = new List<TreeNodeAdv>();
        private readonly ReadOnlyCollection<TreeNodeAdv> mReadOnlyChildren;
        private TreeNodeAdv mParent;
        private bool mIsExpanded;
        private bool mIsLeaf;

        internal TreeNodeAdv(TreeListView tree, object tag)
        {
            mTree = tree;
            mTag = tag;
            mReadOnlyChildren = new ReadOnlyCollection<TreeNodeAdv>(mChildren);
        }

        public object Tag
        {
            get { return mTag; }
        }

        internal TreeListView Tree
        {
            get { return mTree; }
        }

        public TreeNodeAdv Parent
        {
            get { return mParent; }
        }

        public ReadOnlyCollection<TreeNodeAdv> Children
        {
            get { return mReadOnlyChildren; }
        }

        internal List<TreeNodeAdv> InnerChildren
        {
            get { return mChildren; }
        }

        internal int Index
        {
            get { return mParent == null ? -1 : mParent.mChildren.IndexOf(this); }
        }

        public int Level
        {
            get { return mParent == null ? 0 : mParent.Level + 1; }
        }

        /// <summary>
        /// What the model answered for this node's path.
        /// </summary>
        public bool IsLeaf
        {
            get { return mIsLeaf; }
            internal set { mIsLeaf = value; }
        }

        public bool CanExpand
        {
            get { return mChildren.Count > 0; }
        }

        public bool IsExpanded
        {
            get { return mIsExpanded; }
            set
            {
                if (value)
                {
                    Expand();
                }
                else
                {
                    Collapse();
                }
            }
        }

        public bool IsSelected
        {
            get { return mTree != null && mTree.IsNodeSelected(this); }
            set
            {
                if (mTree != null)
                {
                    mTree.SetNodeSelected(this, value);
                }
            }
        }

        public void Expand()
        {
            if (!mIsExpanded && mTree != null)
            {
                mTree.SetExpanded(this, true);
            }
        }

        public void Collapse()
        {
            if (mIsExpanded && mTree != null)
            {
                mTree.SetExpanded(this, false);
            }
        }

        internal void SetExpandedState(bool value)
        {
            mIsExpanded = value;
        }

        internal void AddChild(TreeNodeAdv child, int index)
        {
            child.mParent = this;
            if (index < 0 || index > mChildren.Count)
            {
                index = mChildren.Count;
            }

            mChildren.Insert(index, child);
        }

        internal void RemoveChild(TreeNodeAdv child)
        {
            mChildren.Remove(child);
            child.mParent = null;
        }
    }
}
