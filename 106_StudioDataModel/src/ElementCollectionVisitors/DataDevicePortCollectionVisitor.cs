/*
 * Lets a port's collection take file folders and connection folders, plus anything the
 * collection's IsUDFAndCanBeAdded check approves; other types are refused.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataDevicePortCollectionVisitor : AbstractCollectionVisitor
    {
        #region AbstractCollectionVisitor Members

        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            return element is DataFileFolder || element is DataConnectionFolder ||
                collection.IsUDFAndCanBeAdded(element);
        }

        #endregion
    }
}
