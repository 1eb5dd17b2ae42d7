/*
 * Wraps one IElementProxy set once in the constructor, plus event args that carry the element
 * added or removed. The private parameterless constructor means callers and subclasses must pass
 * an item.
 */
using System;
using Studio.Data.Library;

namespace Studio.Data.Facade.Context
{
    public class ContextElement
    {
        #region Fields
        #endregion

        #region Ctors

        public IElementProxy StoredItem { get; }

        private ContextElement()
        {
        }

        public ContextElement(IElementProxy item)
        {
            StoredItem = item;
        }
        #endregion
    }

    public class ContextElementSetEventArgs : EventArgs
    {
        public ContextElement AddedItem { get; }

        public ContextElementSetEventArgs(ContextElement addedItem)
        {
            AddedItem = addedItem;
        }
    }
}
