/*
 * Accepts only a DataStorage and only into an empty collection; once one element is present,
 * everything is refused.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataContainerCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            return collection.Count == 0 && element is DataStorage;
        }
    }
}
