/*
 * Orders TreeElements by Name with culture-sensitive string comparison; if either element is null,
 * the pair counts as equal. TreeElement.Sort applies this ordering at each level of the tree.
 */
using System;
using System.Collections.Generic;
using TORVATRA.TLVModels;

namespace TORVATRA.TLV.Models
{
    public class TreeElementsSorter : IComparer<TreeElement>
    {
        public int Compare(TreeElement x, TreeElement y)
        {
            TreeElement first = x;
            TreeElement second = y;

            if (first != null && second != null)
            {
                return first.Name.CompareTo(second.Name);
            }

            return 0;
        }
    }
}
