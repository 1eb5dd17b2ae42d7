#region references
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Drawing = System.Drawing;
#endregion

namespace Studio.View.Module.General.TLV.Controls
{
    /// <summary>
    /// Area in charge to draw the icon of the item in the treelist in accordance of its expanded state.
    /// </summary>
    public class IconTLVControl : NodeStateIcon
    {
        /// <summary>
        /// The expanded icon is used only for a non-leaf node that can expand and is expanded. The
        /// node's Tag must be a TLVElement, or the cast throws.
        /// </summary>
        protected override Drawing.Image GetIcon(TreeNodeAdv node)
        {
            if (node.CanExpand == true && node.IsExpanded == true && node.IsLeaf == false)
            {
                return IconHelper.Instance.GetImage(((TLVElement)node.Tag).IndexExpandedIcon);
            }

            return IconHelper.Instance.GetImage(((TLVElement)node.Tag).IndexIcon);
        }
    }
}
