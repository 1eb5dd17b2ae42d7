using System.Collections.Generic;
using System.Windows.Forms;
using Melrovex.TLV.Tree;

namespace Studio.View.Module.General.TLV.Controls
{
    /// <summary>
    /// A system tree of the synchronization dialog: the trees linked to it scroll along with it.
    /// </summary>
    public class TLVSyncControl : TLVControl
    {
        private readonly List<TreeListView> mLinkedTreeViews = new List<TreeListView>();

        public TLVSyncControl()
        {
            VScroll += OnLinkedVScroll;
        }

        public void AddLinkedTreeView(TreeListView tree)
        {
            if (!mLinkedTreeViews.Contains(tree))
            {
                mLinkedTreeViews.Add(tree);
            }
        }

        private void OnLinkedVScroll(object sender, ScrollEventArgs e)
        {
            foreach (TreeListView tree in mLinkedTreeViews)
            {
                tree.SetVScrollPosition(e.NewValue);
            }
        }
    }
}
