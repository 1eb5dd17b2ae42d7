using Studio.Data.Model.ElementCollectionVisitors;

namespace Studio.Data.Model.Configuration
{
    /// <summary>
    /// Represents a collection of device protocols.
    /// </summary>
    public class DataDeviceElements : AbstractWithDefaultElementCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DataDeviceElements"/> class.
        /// </summary>
        /// <param name="parent">The parent.</param>
        public DataDeviceElements(DataDevice parent)
            : base(parent)
        {
            // Device elements are ports; this visitor governs the collection's handling of its
            // items.
            CollectionVisitor = new DataDeviceCollectionVisitor();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataDeviceElements"/> class.
        /// </summary>
        public DataDeviceElements()
            : this(null)
        {
        }
    }
}
