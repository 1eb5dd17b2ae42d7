namespace Studio.Data.Model.ElementCollectionVisitors
{
    /// <summary>
    /// Represents a collection visitor which accepts no elements.
    /// </summary>
    public class EmptyCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            // Rejects every element regardless of the collection.
            return false;
        }
    }
}
