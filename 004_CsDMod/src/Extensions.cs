namespace CsDMod
{
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Contains all the extension-methods.
    /// </summary>
    internal static class Extensions
    {
        #region Methods

        /// <summary>
        /// Returns whether the <paramref name="item"/> appears in a <paramref name="list"/>.
        /// </summary>
        /// <typeparam name="T">The type of the item and the list.</typeparam>
        /// <param name="item">The item to find.</param>
        /// <param name="list">The list containing the item.</param>
        /// <returns>Wether the <paramref name="item"/> appears in a <paramref name="list"/>.</returns>
        public static bool IsElementOf<T>(this T item, params T[] list)
        {
            // Equality follows EqualityComparer<T>.Default. Called with no candidates, params
            // passes an empty array and the result is false. An explicit null array throws
            // ArgumentNullException.
            return list.Contains(item);
        }

        /// <summary>
        /// Returns whether the <paramref name="item"/> appears in a <paramref name="list"/>.
        /// </summary>
        /// <param name="item">The item to find.</param>
        /// <param name="list">The list containing the item.</param>
        /// <returns>Wether the <paramref name="item"/> appears in a <paramref name="list"/>.</returns>
        public static bool IsElementOf(this int item, IEnumerable<int> list)
        {
            // Stops at the first match, so a long or lazy sequence is only read up to it. An empty
            // sequence gives false, and a null one throws.
            return list.Any(i => item == i);
        }

        /// <summary>
        /// Returns whether the <paramref name="item"/> appears in a <paramref name="list"/> (also with an explicit type argument).
        /// </summary>
        public static bool IsElementOf<T>(this T item, IEnumerable<T> list)
        {
            return list.Contains(item);
        }

        #endregion
    }
}
