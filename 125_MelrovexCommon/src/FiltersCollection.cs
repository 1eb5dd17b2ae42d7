using System.Collections.ObjectModel;

namespace Melrovex.Common
{
    /// <summary>
    /// The filters of a view.
    /// </summary>
    public class FiltersCollection : Collection<IFilter>
    {
    }
}
