using System.Windows.Forms;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Module.General.TLV;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Contract for a CustomNodeHelper
    /// </summary>
    public interface INodeHelper
    {
        /// <summary>
        /// Initialize the object for the implementation
        /// </summary>
        void Initialize();

        /// <summary>
        /// Creates a representation of the node for a Element
        /// </summary>
        /// <param name="element">Element to represent</param>
        /// <returns>Returns a TreeListViewNode</returns>
        TLVElement CreateTLVElement(IElement element);

        /// <summary>
        /// Indicates if the Element is compatible with the NodeHelper
        /// </summary>
        /// <param name="element">Element to check</param>
        /// <returns>Returns true when the element is compatible with the NodeHelper</returns>
        bool IsCompatible(IElement element);

        /// <summary>
        /// Gets the type for the element compatible with the helper
        /// </summary>
        string CompatibleType { get; }

        /// <summary>
        /// Implementation to do when the element is selected
        /// </summary>
        /// <param name="proxy">ElementProxy that represents the selected element</param>
        void Select(IElementProxy proxy);

        /// <summary>
        /// Gets the nodecontextmenu for a node created with this helper
        /// </summary>
        ContextMenuStrip NodeContextMenu { get; }

        /// <summary>
        /// Gets the toolstrip for a node created with this helper
        /// </summary>
        ToolStrip NodeToolStrip { get; }
    }
}
