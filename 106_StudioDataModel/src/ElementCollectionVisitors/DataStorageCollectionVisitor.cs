/*
 * Lets a storage's collection take devices and substations, plus anything the collection's
 * IsUDFAndCanBeAdded check approves.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataStorageCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            return element is DataDevice || element is DataSubStation ||
                collection.IsUDFAndCanBeAdded(element);
        }
    }
}
