namespace Melrovex.Common
{
    /// <summary>
    /// A typed filter the user switches on and off (a toolbar button or a menu item); an element of
    /// another type never passes.
    /// </summary>
    public abstract class ConfigurableFilter<T> : IFilter
    {
        public string Name { get; protected set; }

        public virtual bool Configurable
        {
            get { return true; }
        }

        public bool Enabled { get; set; }

        public virtual bool IsExclusive
        {
            get { return false; }
        }

        public abstract bool IsApplicable(T element);

        public bool IsApplicable(object element)
        {
            if (element == null)
                return IsApplicable(default(T));

            return element is T && IsApplicable((T)element);
        }
    }
}
