namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// The model objects from the top of the tree down to one node. The empty path stands for the
    /// invisible root.
    /// </summary>
    public class TreePath
    {
        public static readonly TreePath Empty = new TreePath();

        private readonly object[] mPath;

        public TreePath()
        {
            mPath = new object[0];
        }

        public TreePath(object[] path)
        {
            mPath = path ?? new object[0];
        }

        public object[] FullPath
        {
            get { return mPath; }
        }

        public object FirstNode
        {
            get { return mPath.Length > 0 ? mPath[0] : null; }
        }

        public object LastNode
        {
            get { return mPath.Length > 0 ? mPath[mPath.Length - 1] : null; }
        }

        public bool IsEmpty()
        {
            return mPath.Length == 0;
        }
    }
}
