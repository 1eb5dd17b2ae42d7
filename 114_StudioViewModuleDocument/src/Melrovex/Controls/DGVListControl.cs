using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.Controls
{
    /// <summary>
    /// A read-only grid used as a list: AddItem builds a row (not yet shown) from its cell values,
    /// Items and SelectedItems are the grid's rows, and BeginUpdate/EndUpdate hold the layout while
    /// rows are replaced.
    /// </summary>
    public class DGVListControl : DataGridView
    {
        /// <summary>
        /// Fonts per column, set by the designer.
        /// </summary>
        public Font[] CellFonts { get; set; }

        public DataGridViewRowCollection Items
        {
            get { return Rows; }
        }

        public DataGridViewSelectedRowCollection SelectedItems
        {
            get { return SelectedRows; }
        }

        public DataGridViewRow AddItem(object[] values, object tag)
        {
            DataGridViewRow row = new DataGridViewRow();
            row.CreateCells(this, values);
            row.Tag = tag;
            return row;
        }

        public void BeginUpdate()
        {
            SuspendLayout();
        }

        public void EndUpdate()
        {
            ResumeLayout();
        }

        private readonly List<int> mSortColumns = new List<int>();

        /// <summary>
        /// Sorting on several columns: the grid's own sorting is turned off, and a click on a column
        /// header makes that column the first sort key.
        /// </summary>
        public void NSortSupport()
        {
            mSortColumns.Clear();
            foreach (DataGridViewColumn column in Columns)
                column.SortMode = DataGridViewColumnSortMode.Programmatic;
            ColumnHeaderMouseClick -= OnNSortHeaderClick;
            ColumnHeaderMouseClick += OnNSortHeaderClick;
        }

        /// <summary>Adds a column as the next sort key, after those already added.</summary>
        public void AddColumnToSort(int columnIndex)
        {
            mSortColumns.Remove(columnIndex);
            mSortColumns.Add(columnIndex);
        }

        /// <summary>Sorts the rows by the text of the key columns, in the order they were added.</summary>
        public void NSort()
        {
            if (mSortColumns.Count > 0 && Rows.Count > 1)
                Sort(new NSortComparer(mSortColumns));
        }

        private void OnNSortHeaderClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            mSortColumns.Remove(e.ColumnIndex);
            mSortColumns.Insert(0, e.ColumnIndex);
            NSort();
        }

        private class NSortComparer : IComparer
        {
            private readonly List<int> mColumns;

            public NSortComparer(List<int> columns)
            {
                mColumns = columns;
            }

            public int Compare(object x, object y)
            {
                DataGridViewRow first = (DataGridViewRow)x;
                DataGridViewRow second = (DataGridViewRow)y;
                foreach (int column in mColumns)
                {
                    int result = string.Compare(Convert.ToString(first.Cells[column].Value), Convert.ToString(second.Cells[column].Value), StringComparison.CurrentCultureIgnoreCase);
                    if (result != 0)
                        return result;
                }
                return first.Index.CompareTo(second.Index);
            }
        }
    }
}
