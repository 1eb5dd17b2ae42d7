using System.Collections.Generic;
using System.Linq;

namespace Lorvenia.SettingConverter.Tools
{
    /// <summary>
    /// Orders texts by their place in a reference list; texts not in the list come after all
    /// listed ones, in ordinal order.
    /// </summary>
    public class StringEnumComparer : IComparer<string>
    {
        private readonly List<string> reference;

        public StringEnumComparer(IEnumerable<string> reference)
        {
            this.reference = reference.ToList();
        }

        public int Compare(string x, string y)
        {
            int indexX = reference.IndexOf(x);
            int indexY = reference.IndexOf(y);
            if (indexX < 0 && indexY < 0)
            {
                return string.CompareOrdinal(x, y);
            }
            if (indexX < 0)
            {
                return 1;
            }
            if (indexY < 0)
            {
                return -1;
            }
            return indexX.CompareTo(indexY);
        }
    }
}
