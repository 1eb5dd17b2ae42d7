using System.Windows.Forms;
using Studio.Data.Library;

namespace Studio.View.Module.General.TLV
{
    /// <summary>
    /// Contract for the TreeView Node selector for any TreeView control
    /// </summary>
    public interface INodeSelector
    {
        /// <summary>
        /// Flag to indicate if model is loaded to create the proxys
        /// </summary>
        bool ModelLoaded { get; set; }

        /// <summary>
        /// Flag to indicate if seelected nodes must be cleared or not
        /// </summary>
        bool ClearSelectionFlags { get; set; }

        /// <summary>
        /// Indicates the selection depth
        /// </summary>
        int SelectionDepth { get; set; }

        /// <summary>
        /// Gets or sets the selected item
        /// </summary>
        TLVElement SelectedItem { get; set; }

        /// <summary>
        /// Gets or sets the destination element type
        /// </summary>
        IElementProxy DestinationElementType { get; set; }

        /// <summary>
        /// Checks the condition for a node selection
        /// </summary>
        /// <param name="element">Element node</param>
        /// <param name="newState">New CheckState for the node</param>
        /// <returns>Returns true when the selection is allowed</returns>
        bool CheckSelectCondition(TLVElement element, CheckState newState);
    }
}
