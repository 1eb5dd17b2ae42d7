using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Studio.Data.Model
{
    /// <summary>
    /// Collection of elements.
    /// </summary>
    public interface IElementCollection : IList<IElement>, IDisposable
    {
        /// <summary>
        /// Reference to the parent element.
        /// </summary>
        IElement Parent { get; set; }
        /// <summary>
        /// Read only collection or self.
        /// </summary>
        ReadOnlyCollection<IElement> AsReadOnly { get; }

        /// <summary>
        /// Returns if the element is compatible for the collection by rules.
        /// </summary>
        bool IsCompatible(IElement element);  

        /// <summary>
        /// Returns if the element is a user data folder and the collection holds none yet.
        /// </summary>
        bool IsUDFAndCanBeAdded(IElement element);
    }
}
