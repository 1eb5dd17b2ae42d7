/*
 * Flag values choosing which way a check change spreads through the node tree; All combines
 * Upwards and Downwards.
 */
using System;

namespace Melrovex.TreeListView {
    [Serializable, Flags]
    public enum TreeListCheckDirections {
        None      = 0x00,
        Upwards   = 0x01,
        Downwards = 0x02,
        All       = 0x03,
    }
}
