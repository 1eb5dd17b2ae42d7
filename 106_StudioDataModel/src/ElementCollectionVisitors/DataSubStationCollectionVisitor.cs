/*
 * Lets a substation's collection take devices and voltage levels, plus anything the collection's
 * IsUDFAndCanBeAdded check approves; other types are refused.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataSubStationCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            return element is DataDevice || element is DataVoltageLevel ||
                collection.IsUDFAndCanBeAdded(element);
        }
    }
}
