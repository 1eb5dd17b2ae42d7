using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Melrovex.TLV.Tree.NodeControls
{
    /// <summary>
    /// A piece of a row (text, icon, check box) drawn by a TreeListView inside the column named by
    /// ParentColumn.
    /// </summary>
    public abstract class NodeControl : Component
    {
        private TreeListView mParent;

        [Browsable(false)]
        public TreeListView Parent
        {
            get { return mParent; }
            internal set { mParent = value; }
        }

        public TreeColumn ParentColumn { get; set; }

        public int LeftMargin { get; set; }

        public IToolTipProvider ToolTipProvider { get; set; }

        public abstract Size MeasureSize(TreeNodeAdv node, DrawContext context);

        public abstract void Draw(TreeNodeAdv node, DrawContext context);

        /// <summary>
        /// The cell rectangle given to this control for the node.
        /// </summary>
        protected Rectangle GetBounds(TreeNodeAdv node, DrawContext context)
        {
            return context.Bounds;
        }

        /// <summary>
        /// Throws when called from a thread other than the one that owns the tree.
        /// </summary>
        protected void CheckThread()
        {
            if (Parent != null && Parent.IsHandleCreated && Parent.InvokeRequired)
            {
                throw new InvalidOperationException("Cross-thread calls are not allowed");
            }
        }

        /// <summary>
        /// A left click on this control's cell; returns true when the control took the click.
        /// </summary>
        internal virtual bool OnMouseDown(TreeNodeAdv node, MouseEventArgs args)
        {
            return false;
        }
    }
}
