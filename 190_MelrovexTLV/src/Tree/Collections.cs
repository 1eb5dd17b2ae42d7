using System.Collections.ObjectModel;
using Melrovex.TLV.Tree.NodeControls;

namespace Melrovex.TLV.Tree
{
    internal class TreeColumnCollection : Collection<TreeColumn>
    {
        private readonly TreeListView mOwner;

        public TreeColumnCollection(TreeListView owner)
        {
            mOwner = owner;
        }

        protected override void InsertItem(int index, TreeColumn item)
        {
            base.InsertItem(index, item);
            item.Owner = mOwner;
            mOwner.OnColumnsChanged();
        }

        protected override void SetItem(int index, TreeColumn item)
        {
            this[index].Owner = null;
            base.SetItem(index, item);
            item.Owner = mOwner;
            mOwner.OnColumnsChanged();
        }

        protected override void RemoveItem(int index)
        {
            this[index].Owner = null;
            base.RemoveItem(index);
            mOwner.OnColumnsChanged();
        }

        protected override void ClearItems()
        {
            foreach (TreeColumn column in this)
            {
                column.Owner = null;
            }

            base.ClearItems();
            mOwner.OnColumnsChanged();
        }
    }

    internal class NodeControlsCollection : Collection<NodeControl>
    {
        private readonly TreeListView mOwner;

        public NodeControlsCollection(TreeListView owner)
        {
            mOwner = owner;
        }

        protected override void InsertItem(int index, NodeControl item)
        {
            base.InsertItem(index, item);
            item.Parent = mOwner;
            mOwner.OnColumnsChanged();
        }

        protected override void SetItem(int index, NodeControl item)
        {
            this[index].Parent = null;
            base.SetItem(index, item);
            item.Parent = mOwner;
            mOwner.OnColumnsChanged();
        }

        protected override void RemoveItem(int index)
        {
            this[index].Parent = null;
            base.RemoveItem(index);
            mOwner.OnColumnsChanged();
        }

        protected override void ClearItems()
        {
            foreach (NodeControl control in this)
            {
                control.Parent = null;
            }

            base.ClearItems();
            mOwner.OnColumnsChanged();
        }
    }
}
