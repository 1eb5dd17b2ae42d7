/*
 * The child collection of a DataVoltageLevel, which installs a DataVoltageLevelCollectionVisitor.
 * The parameterless constructor passes a null parent.
 */
using Studio.Data.Model.ElementCollectionVisitors;

namespace Studio.Data.Model.Configuration
{
  public class DataVoltageLevelElements : AbstractElementCollection
  {
    public DataVoltageLevelElements(DataVoltageLevel parent)
       : base(parent)
    {
      CollectionVisitor = new DataVoltageLevelCollectionVisitor();
    }

    public DataVoltageLevelElements()
      : this(null)
    {
    }
  }
}
