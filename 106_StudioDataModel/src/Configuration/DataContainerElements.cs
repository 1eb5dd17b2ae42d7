/*
 * Child collection of a container; DataContainerCollectionVisitor lets in only a DataStorage, and
 * only while the collection is still empty.
 */
using Studio.Data.Model.ElementCollectionVisitors;

namespace Studio.Data.Model.Configuration
{
    public class DataContainerElements : AbstractElementCollection
    {
        public DataContainerElements(DataContainer parent)
            : base(parent)
        {
            this.CollectionVisitor = new DataContainerCollectionVisitor();
        }

        public DataContainerElements()
            : this(null)
        {
        }
    }
}
