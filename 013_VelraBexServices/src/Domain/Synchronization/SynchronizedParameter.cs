/*
 * Base for every synchronized parameter; the name passed to the constructor becomes ItemName.
 */
namespace VelraBex.Services.Domain.Synchronization
{
    public abstract class SynchronizedParameter
    {
        public string ItemName { get; set; }
        protected SynchronizedParameter(string name)
        {
            this.ItemName = name;
        }
    }
}
