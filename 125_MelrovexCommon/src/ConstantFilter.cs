namespace Melrovex.Common
{
    /// <summary>
    /// A typed filter that always takes part, whatever the user chooses.
    /// </summary>
    public abstract class ConstantFilter<T> : ConfigurableFilter<T>
    {
        protected ConstantFilter()
        {
            Enabled = true;
        }

        public override bool Configurable
        {
            get { return false; }
        }
    }
}
