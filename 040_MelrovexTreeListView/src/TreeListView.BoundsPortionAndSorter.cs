/*
 * Adds a plus/minus slot to the standard row-bound portions and orders nodes by their path keys.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.TreeListView {
    public enum TreeListViewItemBoundsPortion {
        Entire    = ItemBoundsPortion.Entire,
        Icon      = ItemBoundsPortion.Icon,
        ItemOnly  = ItemBoundsPortion.ItemOnly,
        Label     = ItemBoundsPortion.Label,
        /// <summary>
        /// 4 lies outside the standard portion values, so TreeListNode.GetBounds computes it itself
        /// instead of passing it to the base.
        /// </summary>
        PlusMinus = 4,
    }

	public class TreeListViewSorter : IComparer {
		public int Compare(object x, object y) {
			var node1 = x as TreeListNode;
			var node2 = y as TreeListNode;

			// Comparing Id strings puts a parent ahead of its children, whose keys start with its
			// key; pairs that are not both nodes compare equal.
			return (node1 != null && node2 != null) ? node1.Id.CompareTo(node2.Id) : 0;
		}
    }
}
