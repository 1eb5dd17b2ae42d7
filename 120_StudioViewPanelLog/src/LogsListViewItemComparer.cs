/*
 * Orders log list rows for a ListView sort by one column and a direction. Column 0 compares the
 * rows' icon indexes, column 1 parses the time text and breaks ties with the next column, and any
 * other column compares subitem text. An Order of -1 reverses the result; every other value keeps
 * ascending order.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Studio.View.Panel.Log
{
    internal class LogsListViewItemComparer : System.Collections.IComparer
    {
        private int mColumn;
        private int mOrder;

        public int Column
        {
            get { return mColumn; }
        }

        public int Order
        {
            get { return mOrder; }
        }

        /// <summary>
        /// Defaults to column 0 in ascending order.
        /// </summary>
        public LogsListViewItemComparer()
        {
            Initialize(0, 1);
        }

        public LogsListViewItemComparer(int column, int order)
        {
            Initialize(column, order);
        }

        private void Initialize(int column, int order)
        {
            mColumn = column;
            mOrder = order;
        }

        public virtual int Compare(object x, object y)
        {
            string xString = string.Empty;
            string yString = string.Empty;
            int compareResult = 0;
            // Both arguments must be ListViewItem; anything else throws InvalidCastException here.
            ListViewItem item1 = (ListViewItem)x;
            ListViewItem item2 = (ListViewItem)y;
            switch (Column)
            {
                case 0:
                    // The icon index is compared as text, so index 10 sorts before index 2.
                    if (item1.SubItems.Count > Column)
                    {
                        xString = item1.ImageIndex.ToString();
                    }
                    if (item2.SubItems.Count > Column)
                    {
                        yString = item2.ImageIndex.ToString();
                    }
                    compareResult = string.Compare(xString, yString);
                    break;
                case 1:
                    // Sorting by Time
                    DateTime time1 = DateTime.Now;
                    // A row without a time subitem falls back to the current time, so it sorts
                    // after entries with earlier times.
                    DateTime time2 = DateTime.Now;
                    if (item1.SubItems.Count > Column)
                    {
                        xString = item1.SubItems[Column].Text;
                        // The date passed here only selects the DateTime type converter; text that
                        // cannot be parsed throws out of Compare.
                        time1 = (DateTime)TypeDescriptor.GetConverter(new DateTime(1990, 5, 6)).ConvertFrom(xString);
                    }
                    if (item2.SubItems.Count > Column)
                    {
                        yString = item2.SubItems[Column].Text;
                        time2 = (DateTime)TypeDescriptor.GetConverter(new DateTime(1990, 5, 6)).ConvertFrom(yString);
                    }
                    compareResult = DateTime.Compare(time1, time2);

                    if (compareResult == 0)
                    {
                        // Equal times fall back to the next column's text. A row lacking that
                        // column keeps its time text in the comparison.
                        if (item1.SubItems.Count > Column + 1)
                        {
                            xString = item1.SubItems[Column + 1].Text;
                        }
                        if (item2.SubItems.Count > Column + 1)
                        {
                            yString = item2.SubItems[Column + 1].Text;
                        }
                        compareResult = string.Compare(xString, yString);
                    }
                    break;
                default:
                    // A missing subitem compares as an empty string, which sorts before any
                    // non-empty text.
                    if (item1.SubItems.Count > Column)
                    {
                        xString = item1.SubItems[Column].Text;
                    }
                    if (item2.SubItems.Count > Column)
                    {
                        yString = item2.SubItems[Column].Text;
                    }
                    compareResult = string.Compare(xString, yString);
                    break;
            }
            // The reversal applies after every case, tie-breaks included.
            if (Order == -1)
            {
                compareResult *= -1;
            }
            return compareResult;
        }
    }
}
