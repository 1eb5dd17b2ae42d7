/*
 * Child collection of a bay; its DataBayCollectionVisitor admits devices and whatever
 * IsUDFAndCanBeAdded allows, and the parameterless constructor leaves the owner null.
 */
using Studio.Data.Model.ElementCollectionVisitors;

namespace Studio.Data.Model.Configuration
{
    public class DataBayElements : AbstractElementCollection
    {
        public DataBayElements(DataBay parent)
            : base(parent)
        {
            this.CollectionVisitor = new DataBayCollectionVisitor();
        }

        public DataBayElements()
            : this(null)
        {
        }
    }
}
