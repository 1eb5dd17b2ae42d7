using System;

namespace Melrovex.TLV.Tree
{
    public enum TreeSelectionMode
    {
        Single,
        Multi,
        MultiSelect
    }

    [Flags]
    public enum GridLineStyle
    {
        None = 0,
        Horizontal = 1,
        Vertical = 2,
        HorizontalAndVertical = 3
    }

    public enum DrawSelectionMode
    {
        None,
        Active,
        Inactive,
        FullRowSelect
    }
}
