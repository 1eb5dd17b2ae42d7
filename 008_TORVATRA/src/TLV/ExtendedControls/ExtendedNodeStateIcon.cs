/*
 * Chooses the icon shown beside each tree node from the TreeElement stored in the node's Tag and
 * fetches the image through ControlHelper.GetIcon. Categories show an opened or closed folder
 * depending on whether the node is expanded. Items show a warning icon when their State is
 * Corrupted, whether expanded or not, and the item icon otherwise. Every other node type shows the
 * sub-item icon. Every node must carry a TreeElement tag, because the cast has no fallback.
 */
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using TORVATRA.Driver.Common;
using TORVATRA.TLVModels;

namespace TORVATRA.TLV.ExtendedControls
{
    public class ExtendedNodeStateIcon : NodeStateIcon
    {
        #region NodeStateIcon Overrides
        protected override System.Drawing.Image GetIcon(TreeNodeAdv node)
        {
            if (((TreeElement)node.Tag).NodeType == TreeElementType.Category)
            {
                if (node.IsExpanded)
                {
                    return ControlHelper.GetIcon(ControlHelper.IconType.CategoryOpened);
                }
                else
                {
                    return ControlHelper.GetIcon(ControlHelper.IconType.CategoryClosed);
                }
            }
            else if (((TreeElement)node.Tag).NodeType == TreeElementType.Item)
            {
                if (((TreeElement)node.Tag).State == TORVATRA.Driver.Abstract.DataModelStateEnum.Corrupted)
                {
                    return ControlHelper.GetIcon(ControlHelper.IconType.ItemWarrning);
                }

                if (node.IsExpanded)
                {
                    return ControlHelper.GetIcon(ControlHelper.IconType.ItemOpened);
                }
                else
                {
                    return ControlHelper.GetIcon(ControlHelper.IconType.ItemClosed);
                }
            }

            return ControlHelper.GetIcon(ControlHelper.IconType.SubItem);
        }
        #endregion
    }
}
