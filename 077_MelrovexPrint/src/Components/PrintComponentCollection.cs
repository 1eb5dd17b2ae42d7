/*
 * Holds the child components of one owner and keeps each child's Parent pointing at that owner:
 * adding sets it, removing or clearing sets it to null, and lookups, copying and enumeration go
 * straight to the inner list.
 */
using System.Collections;
using System.Collections.Generic;

namespace Melrovex.Print.Components
{
    public class PrintComponentCollection : ICollection<IPrintComponent>
    {
        private readonly List<IPrintComponent> mContainer = new List<IPrintComponent>();
        private readonly IPrintComponent mOwner;
        public PrintComponentCollection(IPrintComponent owner)
        {
            mOwner = owner;
        }

        public IPrintComponent Owner
        {
            get { return mOwner; }
        }

        public IPrintComponent this[int index]
        {
            get { return mContainer[index]; }
        }

        #region ICollection<IPrintComponent> Members

        public void Add(IPrintComponent item)
        {
            mContainer.Add(item);
            // Parent is set after the list add, so a component added to two collections ends up
            // parented to the last owner while still listed in both.
            item.Parent = mOwner;
        }

        public void Clear()
        {
            // Parents are detached before the list is emptied, since afterwards nothing would be
            // left to iterate.
            foreach (IPrintComponent component in mContainer)
                component.Parent = null;
            mContainer.Clear();
        }

        public bool Contains(IPrintComponent item)
        {
            return mContainer.Contains(item);
        }

        public void CopyTo(IPrintComponent[] array, int arrayIndex)
        {
            mContainer.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return mContainer.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        public bool Remove(IPrintComponent item)
        {
            bool retVal = mContainer.Remove(item);
            // Only a component that was actually found loses its Parent; removing an absent item
            // leaves it untouched and returns false.
            if (retVal)
                item.Parent = null;
            return retVal;
        }

        #endregion

        #region IEnumerable<IPrintComponent> Members

        public IEnumerator<IPrintComponent> GetEnumerator()
        {
            return mContainer.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return mContainer.GetEnumerator();
        }

        #endregion
    }
}
