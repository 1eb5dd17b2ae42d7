/*
 * Models one node of a parent-linked element tree: each node gets a new Guid identity, an optional
 * parent and a child collection that derived classes assign through the protected Elements setter.
 * Upward queries such as FullName, Storage and GetFirstParentByType follow Parent links, while
 * GetAllChildrenByType, DeepClone and Dispose walk down through Elements.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace Studio.Data.Model
{
    public abstract class AbstractElement : IElement, IVisitable, ICloneable, IHostStorage, IDisposable
    {
        /// <summary>
        /// The shorter constructors all chain here with empty strings and a null parent; setting
        /// Parent does not add this element to the parent's Elements, so the caller must still
        /// insert it there.
        /// </summary>
        protected AbstractElement (string name, string description, IElement parent)
        {
            // Set value.
            this.Id = System.Guid.NewGuid();
            
            this.Parent = parent;

            this.Name = name;
            this.Description = description;
        }

        protected AbstractElement() : this(string.Empty, string.Empty, null) { }
        protected AbstractElement(IElement parent) : this(string.Empty, string.Empty, parent) { }
        protected AbstractElement(string name, IElement parent) : this(name, string.Empty, parent) { }

        [Comparable ("Name")]
        public virtual string Name { get; set; }

        /// <summary>
        /// Полное имя элемента, с учетом имен родителей.
        /// </summary>
        public string FullName
        {
            // Names are prepended from this element upward and joined by backslashes, ending after
            // the storage element or at the top of the chain; with storage "Root", parent "Folder"
            // and this "Item" the result is "Root\Folder\Item", with no leading separator.
            get
            {
                StringBuilder result = new StringBuilder ();

                IElement item = this;
                IElement storage = item.Storage as IElement;
                do
                {
                    result.Insert (0, item.Name);
                    if (item == storage)
                    {
                        break;
                    }
                    item = item.Parent;
                    if (item == null)
                    {
                        break;
                    }
                    result.Insert (0, @"\");
                } while (item != null);
                return result.ToString ();
            }
        }

        public string Description { get; set; }
        public System.Guid Id { get; private set; }

        public IElement Parent { get; set; }

        [Comparable("TypeId")]
        public virtual string TypeId
        {
            get
            {
                return this.GetType ().ToString ();
            }
        }

        public abstract void Accept(IVisitor visitor);

        public IElementCollection Elements { get; protected set; }

        public int ACLevel { get; set; }

        /// <summary>
        /// Возвращает ссылку на элемент типа <paramref name="type"/>,
        /// искомый элемент ищется среди данного элемента и цепочки его родителей
        /// </summary>
        /// <param name="type">Необходимый тип</param>
        /// <returns>Ссылка на элемент типа <paramref name="type"/></returns>
        public IElement GetFirstParentByType(Type type)
        {
            IElement parent = this;
            // Compares exact runtime types, so a subclass of type does not match; the search
            // starts with this element itself and yields null when nothing in the chain matches.
            while (parent != null && parent.GetType() != type)
            {
                parent = parent.Parent;
            }

            return parent;
        }

        public SearchType GetFirstParentByType<SearchType>() where SearchType : IElement
        {
            return (SearchType) this.GetFirstParentByType(typeof(SearchType));
        }

        /// <summary>
        /// Pre-order and depth-first: each non-null child is tested with is, so subclasses match,
        /// and is then searched whether or not it matched; the starting element itself is never
        /// tested.
        /// </summary>
        private void GetChildrenRecurent<SearchType>(List<SearchType> childrenList, IElement parent)
        {
            // парсим поддерево элемента
            if (childrenList == null)
            {
                childrenList = new List<SearchType>();
            }

            // Блокируем парсинг пустого родителя.
            if (parent == null)
            {
                return;
            }

            if (parent.Elements == null)
            {
                return;
            }

            foreach (IElement current in parent.Elements)
            {
                // обрабатываем каждого ребенка
                if (current == null)
                {
                    // Защита от пустых детей. Если что-то пошло не так, и
                    // детям добавились пустые значения
                    continue;
                }

                if (current is SearchType)
                {
                    // Элемент подходящего типа
                    childrenList.Add((SearchType) current);
                }
                this.GetChildrenRecurent(childrenList, current);
            }
        }

        public TSearchType[] GetAllChildrenByType<TSearchType>() where TSearchType : IElement
        {
            List <TSearchType> foundElements = new List<TSearchType>();

            this.GetChildrenRecurent(foundElements, this);
            
            return foundElements.ToArray();
        }

        /// <summary>
        /// Возвращает уровень элемента структуры
        /// </summary>
        public virtual SystemStructureLevelEnum Level => SystemStructureLevelEnum.Element;

        public virtual bool IsUniquePerLocation => false;

        public virtual IElement Storage
        {
            get
            {
                // The base version returns null at a root and otherwise defers to the parent, so
                // the first override found up the chain decides the answer for every descendant.
                if (this.Parent == null)
                {
                    return null;
                }
                else
                {
                    return this.Parent.Storage;
                }
            }
        }

        public abstract object Clone();
        /// <summary>
        /// Clone supplies the copy of this node; each child is deep-cloned and added to the copy's
        /// Elements, which reparents it when that collection is an AbstractElementCollection. A
        /// Clone result that is not an IElement gives null, and no children are copied.
        /// </summary>
        public virtual IElement DeepClone()
        {
            IElement newElement = this.Clone() as IElement;
            if (newElement != null)
                foreach (IElement child in this.Elements.AsReadOnly)
                    newElement.Elements.Add(child.DeepClone());
            return newElement;
        }

        /// <summary>
        /// Метод освобождает все внутренние объекты.
        /// </summary>
        public void Dispose ()
        {
            this.Dispose(true);
            GC.SuppressFinalize (this);
        }

        protected virtual void Dispose (bool disposing)
        {
            // Detaching from the parent and disposing children happen only on an explicit Dispose
            // call, per the standard dispose pattern.
            if (disposing)
            {
                this.Parent = null;
                this.Elements.Dispose ();
            }
        }
    }
}
