/*
 * An element collection owned by a DataStorage that installs a DataStorageCollectionVisitor. The
 * parameterless constructor gives it a null parent.
 */
using Studio.Data.Model.ElementCollectionVisitors;

namespace Studio.Data.Model.Configuration
{
  public class DataStorageElements : AbstractElementCollection
  {
    public DataStorageElements(DataStorage parent)
    : base(parent)
    {
      CollectionVisitor = new DataStorageCollectionVisitor();
    }

    public DataStorageElements()
      : this(null)
    {
    }
  }
}
