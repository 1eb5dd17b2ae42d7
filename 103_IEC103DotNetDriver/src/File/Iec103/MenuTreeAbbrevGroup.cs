/*
 * Holds one slash-separated group of abbreviated menu texts. The constructor splits the text into
 * items, SetItem replaces one item only while the group still fits, and ToString rebuilds the
 * padded group text. All space checks go through GetMaxItemLength, which measures the rebuilt text
 * via GetCurrentLength, so every length rule depends on how ToString joins and pads the items.
 */
using System;

namespace IEC103DotNetDriver.File.Iec103
{
    internal class MenuTreeAbbrevGroup
    {
        internal MenuTreeAbbrevGroup(int groupId, string group)
        {
            this.groupId = groupId;
            // Surrounding blanks are trimmed before splitting and empty parts are dropped, so
            // "A//B/" yields the two items A and B.
            group = group.Trim();
            this.items = group.Split(new[] {GroupSeparator}, StringSplitOptions.RemoveEmptyEntries);
        }

        internal int GroupId
        {
            get { return groupId; }
        }

        internal int MaxLength
        {
            get { return Parameters.MENUEKURZTEXTLEN; }
        }

        internal int ItemsNumber
        {
            get { return items.Length; }
        }

        internal string GetItem(int index)
        {
            if (index < 0 || index >= items.Length)
            {
                return string.Empty;
            }
            return items[index];
        }

        internal bool SetItem(int index, string value)
        {
            //is in range?
            if (index < 0 || index >= items.Length)
            {
                return false;
            }
            //can item value be changed?
            var oldItemLength = items[index].Length;
            // A value no longer than the item it replaces is accepted without further checks. A
            // longer one is allowed only up to GetMaxItemLength, which for an inner item of a
            // multi-item group is its current length, so such items can never grow.
            if (value.Length <= oldItemLength)
            {                
                items[index] = value;
                return true;
            }
            var newItemMaxLength = GetMaxItemLength(index);
            if (value.Length <= newItemMaxLength)
            {                
                items[index] = value;
                return true;
            }            
            return false;
        }

        private int GetCurrentLength()
        {
            return ToString().TrimEnd().Length;
        }

        public override string ToString()
        {
            //join items with '/'
            var group = string.Join(GroupSeparator.ToString(), items);
            //add '/' to the ITEM string at the end
            if (items.Length > 1)
            {
                group = group.PadRight(group.Length + 1, GroupSeparator);
            }
            return group.PadRight(this.MaxLength);
        }

        public int GetMaxItemLength(int index)
        {
            if (index < 0 || index >= items.Length)
            {
                return -1;
            }
            //only 1 item per GROUP
            if (items.Length == 1)
            {
                return MaxLength;
            }
            //last index -> the '/' is not allowed at the end
            if (index == items.Length - 1)
            {
                // Free room is MaxLength minus the rebuilt length minus FKTGRPTEXTLEN, plus the
                // item's own length, since that item is being replaced. With items AB and CD the
                // rebuilt text is "AB/CD/", length 6, giving MaxLength - 6 - FKTGRPTEXTLEN + 2.
                var value = MaxLength - GetCurrentLength() - Parameters.FKTGRPTEXTLEN + items[index].Length;
                if (value > 0)
                {
                    return value;
                }
            }
            return items[index].Length;
        }

        private readonly string[] items;
        private readonly Int32 groupId;

        internal static char GroupSeparator
        {
            get { return '/'; }
        }            
    }    
}
