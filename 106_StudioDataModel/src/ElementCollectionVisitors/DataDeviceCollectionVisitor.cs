/*
 * Lets a device's collection take device ports, plus any element the collection's
 * IsUDFAndCanBeAdded check approves.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataDeviceCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            return element is DataDevicePort || collection.IsUDFAndCanBeAdded(element);
        }
    }
}
