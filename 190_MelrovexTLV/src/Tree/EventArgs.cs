using System;
using System.Windows.Forms;
using Melrovex.TLV.Tree.NodeControls;

namespace Melrovex.TLV.Tree
{
    public class TreeViewAdvEventArgs : EventArgs
    {
        private readonly TreeNodeAdv mNode;

        public TreeViewAdvEventArgs(TreeNodeAdv node)
        {
            mNode = node;
        }

        public TreeNodeAdv Node
        {
            get { return mNode; }
        }
    }

    public class TreeColumnEventArgs : EventArgs
    {
        private readonly TreeColumn mColumn;

        public TreeColumnEventArgs(TreeColumn column)
        {
            mColumn = column;
        }

        public TreeColumn Column
        {
            get { return mColumn; }
        }
    }

    /// <summary>
    /// A mouse event on a node; Control is the node control under the mouse, if any. A handler
    /// that sets Handled stops the view's own reaction.
    /// </summary>
    public class TreeNodeAdvMouseEventArgs : MouseEventArgs
    {
        private readonly MouseEventArgs mMouseEventArgs;
        private readonly TreeNodeAdv mNode;
        private readonly NodeControl mControl;

        public TreeNodeAdvMouseEventArgs(MouseEventArgs args, TreeNodeAdv node, NodeControl control)
            : base(args.Button, args.Clicks, args.X, args.Y, args.Delta)
        {
            mMouseEventArgs = args;
            mNode = node;
            mControl = control;
        }

        /// <summary>
        /// The mouse event of the control this node event came from.
        /// </summary>
        public MouseEventArgs MouseEventArgs
        {
            get { return mMouseEventArgs; }
        }

        public TreeNodeAdv Node
        {
            get { return mNode; }
        }

        public NodeControl Control
        {
            get { return mControl; }
        }

        public bool Handled { get; set; }
    }
}
