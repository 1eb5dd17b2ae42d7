/*
 * Sorts the menu text items of the document model by one of three columns through a private
 * comparer on IEC103 items. Sort casts the shared item list to the IEC103 type, sorts it and
 * stores the result back as the base list; with Unsorted the comparer restores the load order by
 * item index.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.View.Module.Document.MenuTextDocument.Model;

namespace Studio.View.Module.IEC103.Documents.MenuText.Model
{
    /// <summary>
    /// IEC103 Menu Text Document model that extends <see cref="MenuTextDocumentModel"/>.
    /// </summary>
    public class IEC103MenuTextDocumentModel : MenuTextDocumentModel
    {
        public override void Sort(int index, SortOrder sortOrder)
        {
            // Sorting a converted copy and assigning it back replaces the model's list rather than
            // reordering the old one in place.
            var iec103Items = items.ConvertAll<IEC103MenuTextDocumentItem>(item => item as IEC103MenuTextDocumentItem);
            // List.Sort is not stable, so items with equal keys may change their relative order.
            iec103Items.Sort(new IEC103MenuTextDocumentItemComparer(index, sortOrder));

            items = iec103Items.ConvertAll<MenuTextDocumentItem>(item => item);
        }

        /// <summary>
        /// Implements <see cref="IComparer{TItem}"/> for <see cref="IEC103MenuTextDocumentItem"/>s.
        /// </summary>
        private class IEC103MenuTextDocumentItemComparer : IComparer<IEC103MenuTextDocumentItem>
        {
            private readonly int columnIndex;
            private readonly SortOrder sortOrder;

            /// <summary>
            /// IEC103 Menu Text Document Text Item comparer constructor.
            /// </summary>
            /// <param name="columnIndex">The column being sorted.</param>
            /// <param name="sortOrder">The sort order.</param>
            public IEC103MenuTextDocumentItemComparer(int columnIndex, SortOrder sortOrder)
            {
                this.columnIndex = columnIndex;
                this.sortOrder = sortOrder;
            }

            public int Compare(IEC103MenuTextDocumentItem a, IEC103MenuTextDocumentItem b)
            {
                if (SortOrder.Unsorted == sortOrder)
                {
                    // Unsorted ignores the column and orders by Index, which loading assigned in
                    // group order.
                    return a.Index.CompareTo(b.Index);
                }
                
                if (columnIndex == 0)
                {
                    return CompareStrings(a.Address, b.Address, sortOrder);
                }

                if (columnIndex == 1)
                {
                    return CompareStrings(a.Name, b.Name, sortOrder);
                }

                if (columnIndex == 2)
                {
                    return CompareStrings(a.Value, b.Value, sortOrder);
                }
                
                // Column 0 is Address, 1 is Name and 2 is Value; any other column index throws
                // once the order is not Unsorted.
                throw new IndexOutOfRangeException();
            }

            private int CompareStrings(string str1, string str2, SortOrder sortOrder)
            {
                // String.Compare with no options uses the current culture and places null before
                // any string.
                int result = String.Compare(str1, str2);

                // The compare result is negated for Ascending and returned unchanged for
                // Descending and any other order.
                switch (sortOrder)
                {
                    case SortOrder.Ascending:
                        return -result;
                        
                    case SortOrder.Descending:
                        return result;

                    default:
                        return result;
                }
            }
        }
    }
}
