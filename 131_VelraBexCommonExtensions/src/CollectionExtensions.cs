using System.Collections.Generic;

namespace VelraBex.Common.Common.Extensions
{
    public static class CollectionExtensions
    {
        /// <summary>
        /// Adds the items the list does not hold yet.
        /// </summary>
        public static void AddUnique<T>(this List<T> list, IEnumerable<T> items)
        {
            foreach (var item in items)
            {
                if (!list.Contains(item))
                {
                    list.Add(item);
                }
            }
        }
    }
}
