/*
 * Child collection of a connection; its EmptyCollectionVisitor rejects every element, so the
 * compatibility check never admits children under a connection.
 */
using Studio.Data.Model.ElementCollectionVisitors;

namespace Studio.Data.Model.Configuration
{
    public class DataConnectionElements : AbstractElementCollection
    {
        public DataConnectionElements(DataConnection parent)
            : base(parent)
        {
            this.CollectionVisitor = new EmptyCollectionVisitor();
        }

        public DataConnectionElements()
            : this(null)
        {
        }
    }
}
