using System.Collections.ObjectModel;
using Studio.Data.Library;


namespace Studio.Data.Facade
{
    /// <summary>
    /// Keyed collection of <c>Studio.Data.Library.IElementProxyFactory</c> instances, keying each factory by supported types.
    /// </summary>
    public sealed class ElementProxyFactorySet : KeyedCollection<string, IElementProxyFactory>
    {
        /// <summary>
        /// Gets key for the given item.
        /// </summary>
        /// <param name="item">Value for which key is to be resolved.</param>
        /// <returns>Key associated with the given value.</returns>
        protected override string GetKeyForItem(IElementProxyFactory item)
        {
            // One factory per SupportedType string; a second factory for the same type makes Add
            // throw.
            return item.SupportedType;
        }
    }
}
