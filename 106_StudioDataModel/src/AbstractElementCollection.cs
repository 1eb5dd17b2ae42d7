/*
 * Holds an element's children keyed by the string form of each child's Id, and keeps every child's
 * Parent pointing at the collection's owner: inserts and replacements attach, removals and clears
 * detach. Each insert or replacement is first checked for compatibility through CollectionVisitor,
 * and an incompatible element raises IncompatibleElementException without changing the collection.
 */
using System;
using System.Collections.ObjectModel;
using Studio.Data.Model.ElementCollectionVisitors;
using Studio.Data.Model.Exceptions;

namespace Studio.Data.Model
{
    public abstract class AbstractElementCollection : KeyedCollection<string, IElement>, IElementCollection, IDisposable
    {
        /// <summary>
        /// Must be set by a derived class before any Add, Insert or indexer assignment, because
        /// every compatibility check calls through it.
        /// </summary>
        protected IElementCollectionVisitor CollectionVisitor { get; set; }

        protected AbstractElementCollection(IElement parent)
        {
            this.mParent = parent;
        }

        protected AbstractElementCollection() : this(null) { }

        #region Override members

        protected override void ClearItems()
        {
            foreach (var element in this)
                element.Parent = null;

            base.ClearItems();
        }

        protected override string GetKeyForItem(IElement item)
        {
            // Keys are Guid strings, so adding a second element with the same Id makes the base
            // collection throw ArgumentException.
            return item.Id.ToString();
        }

        protected override void InsertItem(int index, IElement item)
        {
            if (this.IsCompatibleElement(item))
            {
                item.Parent = this.Parent;
                base.InsertItem(index, item);
            }
            else
            {
                throw new IncompatibleElementException(this.Parent, item);
            }
        }

        protected override void RemoveItem(int index)
        {
            this[index].Parent = null;
            base.RemoveItem(index);
        }

        protected override void SetItem(int index, IElement item)
        {
            if (this.IsCompatibleElement(item))
            {
                // The replaced element is detached before the new one is attached and stored.
                this[index].Parent = null;
                item.Parent = this.Parent;
                base.SetItem(index, item);
            }
            else
            {
                throw new IncompatibleElementException(this.Parent, item);
            }
        }

        #endregion

        private IElement mParent;

        public IElement Parent
        {
            get
            {
                return mParent;
            }
            // Changing the owner does not update the Parent of elements already held.
            set
            {
                mParent = value;
            }
        }
        private bool IsCompatibleElement(IElement element)
        {
            return CollectionVisitor.CheckCompatibility(this, element);
        }
                
        public bool IsCompatible(IElement element)
        {
            return this.IsCompatibleElement(element);
        }

        public bool IsUDFAndCanBeAdded(IElement element)
        {
            return ElemementCollectionUtilities.IsUDFAndCanBeAdded(this, element);
        }

        public ReadOnlyCollection<IElement> AsReadOnly
        {
            get
            {
                // ReadOnlyCollection wraps this collection rather than copying it, so later
                // changes show through the returned view.
                return new ReadOnlyCollection<IElement>(this);
            }   
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Elements are disposed first and then cleared, and the clear sets each Parent to
                // null again through ClearItems.
                this.mParent = null;

                foreach (var element in this)
                    element.Dispose();

                this.Clear();
            }
        }
    }
}
