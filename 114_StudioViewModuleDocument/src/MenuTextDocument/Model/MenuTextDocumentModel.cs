using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Melrovex.TLV.Tree;

namespace Studio.View.Module.Document.MenuTextDocument.Model
{
    /// <summary>
    /// The flat list of menu text items shown by a menu text document: the root holds every item,
    /// and no item has children. Sort orders the items by a column; the protocol models override it
    /// for their own columns.
    /// </summary>
    public class MenuTextDocumentModel : ITreeModel
    {
        /// <summary>The sort order of a column, as the list's columns give it.</summary>
        public enum SortOrder
        {
            Unsorted = System.Windows.Forms.SortOrder.None,
            Ascending = System.Windows.Forms.SortOrder.Ascending,
            Descending = System.Windows.Forms.SortOrder.Descending
        }

        protected List<MenuTextDocumentItem> items = new List<MenuTextDocumentItem>();

        public event EventHandler<TreeModelEventArgs> NodesChanged;
        public event EventHandler<TreeModelEventArgs> NodesInserted;
        public event EventHandler<TreeModelEventArgs> NodesRemoved;
        public event EventHandler<TreePathEventArgs> StructureChanged;

        public List<MenuTextDocumentItem> Items
        {
            get { return items; }
        }

        public void SetItems(List<MenuTextDocumentItem> data)
        {
            items = data ?? new List<MenuTextDocumentItem>();
            OnStructureChanged();
        }

        public IEnumerable GetChildren(TreePath treePath)
        {
            if (treePath.IsEmpty())
                return items;
            return new MenuTextDocumentItem[0];
        }

        public bool IsLeaf(TreePath treePath)
        {
            return true;
        }

        /// <summary>
        /// Column 0 is the item name (the reference text), column 1 its value (the target text);
        /// Unsorted restores the file's order.
        /// </summary>
        public virtual void Sort(int index, SortOrder sortOrder)
        {
            items.Sort((a, b) =>
            {
                if (sortOrder == SortOrder.Unsorted)
                    return a.Index.CompareTo(b.Index);
                int result = index == 0 ? string.Compare(a.Name, b.Name) : string.Compare(a.Value, b.Value);
                return sortOrder == SortOrder.Descending ? -result : result;
            });
        }

        public void OnStructureChanged()
        {
            if (StructureChanged != null)
                StructureChanged(this, new TreePathEventArgs(TreePath.Empty));
        }
    }
}
