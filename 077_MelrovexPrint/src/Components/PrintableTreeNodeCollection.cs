/*
 * Keeps a tree node's children in insertion order and unlinks a node's Parent when it is removed
 * or the list is cleared. ResetState walks the whole subtree and resets every content component,
 * so the tree can be printed again.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Melrovex.Print.Components
{
    public class PrintableTreeNodeCollection: ICollection<PrintableTreeNode>
    {
        private readonly List<PrintableTreeNode> mCollection = new List<PrintableTreeNode>();

        public void Add(PrintableTreeNode item)
        {
            mCollection.Add(item);
        }
        
        public void Clear()
        {
            foreach(PrintableTreeNode node in mCollection)
            {
                node.Parent = null;
            }
            mCollection.Clear();
        }
        
        public bool Contains(PrintableTreeNode item)
        {
            return mCollection.Contains(item);
        }
        
        public void CopyTo(PrintableTreeNode[] array, int arrayIndex)
        {
            mCollection.CopyTo(array, arrayIndex);
        }
        
        public int Count
        {
            get { return mCollection.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        public bool Remove(PrintableTreeNode item)
        {
            // Parent is cleared only when the node was actually in the list; otherwise false is
            // returned and the node is left untouched.
            if(mCollection.Remove(item))
            {
                item.Parent = null;
                return true;
            }
            return false;
        }
        
        public PrintableTreeNode this [int index]
        {
            get
            {
                return mCollection[index];   
            }
            set
            {
                // Replacing a node by index neither clears the old node's Parent nor sets the new
                // one's.
                mCollection[index] = value;
            }
        }

        public IEnumerator<PrintableTreeNode> GetEnumerator()
        {
            return mCollection.GetEnumerator();
        }
        
        IEnumerator IEnumerable.GetEnumerator()
        {
            return mCollection.GetEnumerator();    
        }

        public void ResetState()
        {
            foreach(PrintableTreeNode node in mCollection)
            {
                if(node.Content != null)
                {
                    node.Content.ResetState();
                }
                // Recursing into each node's children reaches every descendant, including those
                // whose own content is null.
                node.Nodes.ResetState();
            }
        }
    }
}
