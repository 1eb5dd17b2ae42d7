/*
 * Base for rules that decide whether an element may be placed in a given collection.
 */
namespace Studio.Data.Model.ElementCollectionVisitors
{
    public abstract class AbstractCollectionVisitor : IElementCollectionVisitor
    {
        #region IElementCollectionVisitor Members

        public abstract bool CheckCompatibility(IElementCollection collection, IElement element);

        #endregion
    }
}
