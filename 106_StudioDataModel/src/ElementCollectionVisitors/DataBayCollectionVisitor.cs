/*
 * Lets a bay's collection take devices, plus any element the collection's own IsUDFAndCanBeAdded
 * check approves.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataBayCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            return element is DataDevice || collection.IsUDFAndCanBeAdded(element);
        }
    }
}
