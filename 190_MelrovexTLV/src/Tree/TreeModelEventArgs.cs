namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// Names the parent path and the children (and, for inserts, their indices) a model change
    /// is about.
    /// </summary>
    public class TreeModelEventArgs : TreePathEventArgs
    {
        private readonly object[] mChildren;
        private readonly int[] mIndices;

        public TreeModelEventArgs(TreePath parent, object[] children)
            : this(parent, null, children)
        {
        }

        public TreeModelEventArgs(TreePath parent, int[] indices, object[] children)
            : base(parent)
        {
            mIndices = indices;
            mChildren = children ?? new object[0];
        }

        public object[] Children
        {
            get { return mChildren; }
        }

        public int[] Indices
        {
            get { return mIndices; }
        }
    }
}
