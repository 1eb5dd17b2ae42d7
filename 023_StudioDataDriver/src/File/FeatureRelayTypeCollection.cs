namespace Studio.Data.Driver.File
{
    using System.Collections.ObjectModel;
    using System.Reflection;

    /// <summary>
    /// Class that will hold the collection of RelayType collection IDs
    /// </summary>
    [DefaultMember("Item")]
    public class FeatureRelayTypeCollection : KeyedCollection<int, ARelayTypeCollection>
    {
        /// <summary>
        /// Public member. Returns the integer key of the object
        /// </summary>
        /// <param name="item">The relay type collection that should provide the key value</param>
        /// <returns>The result key value</returns>
        protected override int GetKeyForItem(ARelayTypeCollection item)
        {
            // Each relay type collection is keyed by its FeatureId. Adding two collections with
            // the same feature id makes KeyedCollection throw ArgumentException.
            return item.FeatureId;
        }
    }
}
