/*
 * Orders ListView rows by the text of one column, as the non-generic IComparer that ListView
 * sorting takes; column and direction are fixed when it is built.
 */
namespace Studio.View.Module.IEC61850
{
    using System.Collections;
    using System.Windows.Forms;

    public class ListViewItemComparer : IComparer
    {
        private int mColumn;
        private SortOrder mSortOrder;

        public ListViewItemComparer(int column, SortOrder sortOrder)
        {
            this.mColumn = column;
            this.mSortOrder = sortOrder;
        }

        public int Compare(object x, object y)
        {
            ListViewItem item = (ListViewItem) x;
            ListViewItem item2 = (ListViewItem) y;
            string str = string.Empty;
            // A row with fewer subitems than the column index counts as empty text, so in
            // ascending order it sorts before rows with text.
            if (this.mColumn < item.SubItems.Count)
            {
                str = item.SubItems[this.mColumn].Text;
            }
            string str2 = string.Empty;
            if (this.mColumn < item2.SubItems.Count)
            {
                str2 = item2.SubItems[this.mColumn].Text;
            }
            int num = 0;
            if (this.mSortOrder == SortOrder.Ascending)
            {
                num = string.Compare(str, str2);
            }
            else
            {
                num = string.Compare(str2, str);
            }
            return num;
        }
    }
}
