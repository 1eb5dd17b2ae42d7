using System.Collections.ObjectModel;

namespace Melrovex.Common
{
    /// <summary>
    /// The filters of a view.
    /// </summary>
    public class FiltersCollection : Collection<IFilter>
    {
        /// <summary>
        /// The filter of that name, or null.
        /// </summary>
        public IFilter this[string name]
        {
            get
            {
                foreach (IFilter filter in this)
                {
                    if (filter.Name == name)
                        return filter;
                }
                return null;
            }
        }

        /// <summary>
        /// Whether a filter of that name is in the collection.
        /// </summary>
        public bool Contains(string name)
        {
            return this[name] != null;
        }
    }
}
