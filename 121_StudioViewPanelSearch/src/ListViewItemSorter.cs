using System;
using System.Collections;
using System.Windows.Forms;

namespace Studio.View.Panel.Search
{
    /// <summary>
    /// Sorts ListView rows by the text of one column, ascending or descending.
    /// </summary>
    internal class ListViewItemSorter : IComparer
    {
        private readonly int mColumn;
        private readonly SortOrder mOrder;

        public ListViewItemSorter(int column, SortOrder order)
        {
            mColumn = column;
            mOrder = order;
        }

        public int Compare(object x, object y)
        {
            int result = string.Compare(GetText(x as ListViewItem), GetText(y as ListViewItem), StringComparison.CurrentCultureIgnoreCase);
            return mOrder == SortOrder.Descending ? -result : result;
        }

        private string GetText(ListViewItem item)
        {
            if (item == null || mColumn >= item.SubItems.Count)
                return string.Empty;
            return item.SubItems[mColumn].Text;
        }
    }
}
