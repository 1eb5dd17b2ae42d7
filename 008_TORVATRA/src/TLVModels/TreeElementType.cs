using TORVATRA.Driver;

namespace TORVATRA.TLVModels
{
    /// <summary>
    /// Element types in the source tree
    /// </summary>
    public enum TreeElementType
    {
        /// <summary>
        /// Category type
        /// </summary>
        Category,

        /// <summary>
        /// Item type
        /// </summary>
        Item,

        /// <summary>
        /// Subitem type
        /// </summary>
        Subitem
    }
}
