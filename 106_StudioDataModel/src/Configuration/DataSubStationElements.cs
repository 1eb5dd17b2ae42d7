/*
 * The child collection of a DataSubStation, which installs a DataSubStationCollectionVisitor. The
 * parameterless constructor passes a null parent.
 */
using Studio.Data.Model.ElementCollectionVisitors;

namespace Studio.Data.Model.Configuration
{
  public class DataSubStationElements : AbstractElementCollection
  {
    public DataSubStationElements(DataSubStation parent)
    : base(parent)
    {
      CollectionVisitor = new DataSubStationCollectionVisitor();
    }

    public DataSubStationElements()
      : this(null)
    {
    }
  }
}
