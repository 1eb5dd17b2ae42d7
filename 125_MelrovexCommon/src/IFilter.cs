namespace Melrovex.Common
{
    /// <summary>
    /// A filter that decides whether an element is shown.
    /// </summary>
    public interface IFilter
    {
        /// <summary>
        /// Name of the filter (also the key of its display text).
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Whether the user can switch the filter on and off.
        /// </summary>
        bool Configurable { get; }

        /// <summary>
        /// Whether a configurable filter is switched on.
        /// </summary>
        bool Enabled { get; set; }

        /// <summary>
        /// Exclusive filters must all apply; the others are or-ed.
        /// </summary>
        bool IsExclusive { get; }

        /// <summary>
        /// Whether the element passes the filter.
        /// </summary>
        bool IsApplicable(object element);
    }
}
