using System.Collections.ObjectModel;

using Studio.Data.Library;
using Studio.Data.Model;


namespace Studio.Data.Facade
{
    /// <summary>
    /// Collection of <c>IElementProxy</c> instances that associates each instance with its IElement as key.
    /// </summary>
    public class ElementProxyCollection : KeyedCollection<IElement, IElementProxy>
    {
        /// <summary>
        /// Gets the specified item's key from its associated element.
        /// </summary>
        /// <param name="item">The proxy item in the collection.</param>
        /// <returns>The data element associated to the given data item proxy.</returns>
        protected override IElement GetKeyForItem(IElementProxy item)
        {
            // The key is the proxied element, so two proxies for the same element cannot both be
            // added, and keys rely on the element's equality.
            return item.Data;
        }
    }
}
