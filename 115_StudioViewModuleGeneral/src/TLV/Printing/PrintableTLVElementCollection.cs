/*
 * List-backed collection of printable tree elements that clears the Parent link of elements it
 * drops and can reset the print state of a whole subtree.
 */
using System.Collections;
using System.Collections.Generic;

namespace Studio.View.Module.General.TLV.Printing
{    
    public class PrintableTLVElementCollection : ICollection<PrintableTLVElement>
    {
        readonly List<PrintableTLVElement> mCollection = new List<PrintableTLVElement>();

        /// <summary>
        /// Add does not set the item's Parent; callers link it themselves, for example through the
        /// parent constructor.
        /// </summary>
        public void Add(PrintableTLVElement item)
        {
            mCollection.Add(item);
        }

        /// <summary>
        /// Every element's Parent is cleared before the list is emptied, so dropped nodes no longer
        /// point back into the tree.
        /// </summary>
        public void Clear()
        {
            foreach (PrintableTLVElement element in mCollection)
            {
                element.Parent = null;
            }
            mCollection.Clear();
        }

        public bool Contains(PrintableTLVElement item)
        {
            return mCollection.Contains(item);
        }

        public void CopyTo(PrintableTLVElement[] array, int arrayIndex)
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

        public bool Remove(PrintableTLVElement item)
        {
            // Parent is cleared only when the item was actually in the list; a missing item
            // returns false and is left untouched.
            if (mCollection.Remove(item))
            {
                item.Parent = null;
                return true;
            }
            return false;
        }

        public PrintableTLVElement this[int index]
        {
            get { return mCollection[index]; }
            // Replacing by index neither clears the old element's Parent nor sets the new one's.
            set { mCollection[index] = value; }
        }

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return mCollection.GetEnumerator();
        }

        #endregion

        #region IEnumerable<PrintableTLVElement> Members

        public IEnumerator<PrintableTLVElement> GetEnumerator()
        {
            return mCollection.GetEnumerator();
        }

        #endregion

        /// <summary>
        /// Recursive, depth first: each element's content is reset, then its own children. Elements
        /// keep no print state of their own, because PrintableTLVElement.State is derived from
        /// content and children.
        /// </summary>
        public void ResetState()
        {
            foreach (PrintableTLVElement element in mCollection)
            {
                if (element.Content != null)
                    element.Content.ResetState();
                element.Nodes.ResetState();
            }
        }
    }
}
