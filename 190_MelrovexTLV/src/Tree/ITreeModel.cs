using System;
using System.Collections;

namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// The data behind a TreeListView: children and leaf state of each path, and the events that
    /// tell the view what changed.
    /// </summary>
    public interface ITreeModel
    {
        IEnumerable GetChildren(TreePath treePath);

        bool IsLeaf(TreePath treePath);

        event EventHandler<TreeModelEventArgs> NodesChanged;

        event EventHandler<TreeModelEventArgs> NodesInserted;

        event EventHandler<TreeModelEventArgs> NodesRemoved;

        event EventHandler<TreePathEventArgs> StructureChanged;
    }
}
