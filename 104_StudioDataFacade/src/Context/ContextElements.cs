/*
 * Keeps the current context elements in a list and reports additions and notifying removals
 * through ContextElementSet. AddItem<T> first drops any element whose runtime type is exactly T,
 * so it keeps one element per such type; lookups match either that exact type or the stored proxy
 * by reference.
 */
using System;
using System.Collections.Generic;
using Studio.Data.Library;

namespace Studio.Data.Facade.Context
{
    public class ContextElements
    {
        #region Fields

        private List<ContextElement> mElements;

        /// <summary>
        /// A public delegate field, not an event, so outside code can assign over it as well as add
        /// handlers.
        /// </summary>
        public EventHandler<ContextElementSetEventArgs> ContextElementSet;

        #endregion Fields

        #region Ctors

        public ContextElements()
        {
            mElements = new List<ContextElement>();
        }
        #endregion

        #region Methods

        public void AddItem<T>(T item) where T : ContextElement
        {
            // Silent removal, so replacing an element raises one event for the new item instead of
            // one for the old and one for the new.
            Remove<T>(false);
            mElements.Add(item);
            OnItemSet<T>(item);
        }

        private IElementProxy Remove<T>(bool notify) where T : ContextElement
        {
            var element = TryGet<T>();
            if (element != null && mElements.Remove(element) && notify)
            {
                OnItemSet<T>(element);
            }
            if(element == null)
            {
                return null;
            }
            return element.StoredItem;
        }

        public IElementProxy Remove<T>() where T : ContextElement
        {
            return Remove<T>(true);
        }

        public bool Remove<T>(T exactTypedAndReferenced) where T : ContextElement
        {
            var searchedElement = TryGet<T>();

            // Matches by type, then by stored proxy reference: a new T wrapping the same proxy
            // removes the held element, while one wrapping another proxy returns false and changes
            // nothing.
            bool result = searchedElement != null && searchedElement.StoredItem == exactTypedAndReferenced.StoredItem && mElements.Remove(searchedElement);

            if (result)
            {
                OnItemSet<T>(searchedElement);
            }
            return result;
        }

        public bool Remove(IElementProxy elementProxy)
        {
            var searchedElement = TryGet(elementProxy);

            var result = searchedElement != null && mElements.Remove(searchedElement);

            if (result)
            {
                OnItemSet<ContextElement>(searchedElement);
            }
            return result;
        }

        public void RemoveAll()
        {
            // Clears without raising ContextElementSet.
            mElements.Clear();
        }

        private ContextElement TryGet<T>() where T : ContextElement
        {
            // Exact type match: TryGet<ContextElement>() does not find a ToCutContextElement.
            return mElements.Find(element => element.GetType() == typeof(T));
        }

        private ContextElement TryGet(IElementProxy elementProxy)
        {
            return mElements.Find(element => element.StoredItem == elementProxy);
        }

        public IElementProxy GetElementAt<T>() where T : ContextElement
        {
            var element = TryGet<T>();

            return element == null ? null : element.StoredItem;
        }

        private void OnItemSet<T>(ContextElement item) where T : ContextElement
        {
            ContextElementSet?.Invoke(this, new ContextElementSetEventArgs(item));
        }

        #endregion Methods
    }
}
