using System.Collections.Generic;
using Melrovex.TLV.Tree;
using TORVATRA.TLV.Models;
using TORVATRA.TLVModels;


namespace TORVATRA.TLV.Models
{
    /// <summary>
    /// Interface for TreeModels
    /// </summary>
    interface IExtendedTreeModel : ITreeModel
    {
        /// <summary>
        /// Raised when the selection in the tree changes, so listeners can update their views.
        /// </summary>
        event System.EventHandler<SelectionSizeChangedEventsArgs> SelectedElementChanged;

        /// <summary>
        /// Collection of the tree element for this tree model.
        /// </summary>
        List<TreeElement> Tree { get; }
    }
}
