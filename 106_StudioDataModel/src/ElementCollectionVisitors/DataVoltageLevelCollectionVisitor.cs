/*
 * Lets a voltage level's collection take devices and bays, plus anything IsUDFAndCanBeAdded
 * approves; other types are refused.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataVoltageLevelCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            return element is DataDevice || element is DataBay || collection.IsUDFAndCanBeAdded(element);
        }
    }
}
