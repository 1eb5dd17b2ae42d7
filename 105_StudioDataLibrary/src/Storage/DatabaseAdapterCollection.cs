using System.Collections.ObjectModel;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Settings;

namespace Studio.Data.Library.Storage
{
    /// <summary>
    /// Adapters are keyed by their storage path, so two adapters for the same path cannot coexist;
    /// adding a second throws.
    /// </summary>
    internal class DatabaseAdapterCollection : KeyedCollection<string, DatabaseAdapter>
    {
        /// <summary>
        /// Return the key for an item in the collection
        /// </summary>
        protected override string GetKeyForItem(DatabaseAdapter item)
        {
            // Storage must be set before the item is added, since the key is read on insert.
            return item.Storage.Path;
        }
    }
}
