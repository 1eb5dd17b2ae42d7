using System;
using System.Collections.Generic;
using Melrovex.Common;
using Melrovex.TLV.Tree;
using Studio.Data.Driver.File;

namespace Studio.View.Module.Document.EventsDocument
{
    public class TLVModel : ITreeModel
    {
        private readonly FiltersCollection mFilters = new FiltersCollection();
        private DocumentEventsPresenter mPresenter;
        private EventsFile mEventsFile;

        public TLVModel(DocumentEventsPresenter presenter)
        {
            mPresenter = presenter;
        }

        /// <summary>
        /// Gets the filters for the Tree.
        /// </summary>
        public FiltersCollection Filters
        {
            get { return mFilters; }
        }

        /// <summary>
        /// Gets or sets the events file shown by the Tree.
        /// </summary>
        public EventsFile Data
        {
            get { return mEventsFile; }
            set 
            {
                // Every new file raises StructureChanged so the tree reloads from the root.
                mEventsFile = value;
                ForceUpdate();
            }
        }

        /// <summary>
        /// Gets child nodes of a parent path.
        /// </summary>
        public System.Collections.IEnumerable GetChildren(TreePath treePath)
        {
            return OnGetChildren(treePath);
        }

        protected virtual System.Collections.IEnumerable OnGetChildren(TreePath treePath)
        {
            // The base model has no children and treats every node as a leaf; derived models
            // supply the structure.
            return null;
        }

        /// <summary>
        /// Returns true if the node represented by this TreePath has no child node.
        /// </summary>
        public bool IsLeaf(TreePath treePath)
        {
            return OnIsLeaf(treePath);
        }

        protected virtual bool OnIsLeaf(TreePath treePath)
        {
            return true;
        }

        #region ITreeModel Members

        public event System.EventHandler<TreeModelEventArgs> NodesChanged;

        public event System.EventHandler<TreeModelEventArgs> NodesInserted;

        public event System.EventHandler<TreeModelEventArgs> NodesRemoved;

        public event System.EventHandler<TreePathEventArgs> StructureChanged;

        #endregion

        #region ITreeModel Members

        public void ForceUpdate()
        {
            // Only StructureChanged is ever raised here; the insert, change and remove events are
            // declared but never fired by this class.
            if (StructureChanged != null)
                StructureChanged(this, new TreePathEventArgs());
        }

        #endregion
    }
}
