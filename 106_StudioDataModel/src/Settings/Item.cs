/*
 * One item of an exportable setting, with an index and value fixed at construction and a position,
 * group and hidden flag that can change later.
 */
using System;

namespace Studio.Data.Model.Settings
{
    // ----------------------------------------------------------------------
    /// <summary>
    /// Holding exportable settings item data.
    /// </summary>
    public class Item
    {
        /// <summary>
        /// Short form: column and row -1, an empty group, and hidden, so an item is hidden unless
        /// the full constructor says otherwise.
        /// </summary>
        public Item(Int32 index, string value) : this(index, value, -1, -1, string.Empty, true) { }

        public Item(Int32 index, string value, Int32 column, Int32 row, string group, bool isHidden)
        {
            this.Index = index;
            this.Value = value;
            this.Column = column;
            this.Row = row;
            this.Group = group;
            this.IsHidden = isHidden;
        }
        //------------------------------------------------------------
        public string Value { get; private set; }
        public Int32 Index { get; private set; }
        public Int32 Column { get; set; }
        public Int32 Row { get; set; }
        public string Group { get; set; }
        public bool IsHidden { get; set; }
    }
    // ----------------------------------------------------------------------
}
