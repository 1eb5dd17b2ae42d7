using System;

namespace Melrovex.TLV.Tree
{
    public class TreePathEventArgs : EventArgs
    {
        private readonly TreePath mPath;

        public TreePathEventArgs()
        {
            mPath = new TreePath();
        }

        public TreePathEventArgs(TreePath path)
        {
            mPath = path ?? new TreePath();
        }

        public TreePath Path
        {
            get { return mPath; }
        }
    }
}
