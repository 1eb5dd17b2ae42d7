/*
 * Keyed collection of Parameter items indexed by Id; adding two items with the same Id throws.
 */
using System.Collections.ObjectModel;

namespace Studio.Data.Facade.Connection
{
  public class ParameterCollection : KeyedCollection<int, Parameter>
  {
    protected override int GetKeyForItem(Parameter item)
    {
      return item.Id;
    }
  }
}
