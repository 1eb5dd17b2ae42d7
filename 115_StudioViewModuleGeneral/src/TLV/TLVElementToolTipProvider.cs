namespace Studio.View.Module.General.TLV
{
    using Melrovex.TLV.Tree;
    using Melrovex.TLV.Tree.NodeControls;

    /// <summary>
    /// Shows the tooltip of the TLVElement stored in a tree node's Tag.
    /// </summary>
    public class TLVElementToolTipProvider : IToolTipProvider
    {
        #region Implementation of IToolTipProvider

        /// <summary>
        /// retrieves the toop tip for the specified node.
        /// </summary>
        /// <param name="node">The node for which we want a tool tip.</param>
        /// <param name="nodeControl">unused</param>
        /// <returns>The tool tip.</returns>
        public string GetToolTip(TreeNodeAdv node, NodeControl nodeControl)
        {
            // Nodes without a TLVElement tag get an empty tooltip.
            var element = node == null ? null : node.Tag as TLVElement;
            return element == null ? string.Empty : element.ToolTip;
        }

        #endregion
    }
}
