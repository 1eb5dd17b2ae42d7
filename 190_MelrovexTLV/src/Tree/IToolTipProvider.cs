using Melrovex.TLV.Tree.NodeControls;

namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// Gives the tooltip of a node shown by a node control.
    /// </summary>
    public interface IToolTipProvider
    {
        string GetToolTip(TreeNodeAdv node, NodeControl nodeControl);
    }
}
