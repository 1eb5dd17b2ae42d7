/*
 * Synchronized parameter carrying a single string value under its item name.
 */
namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedSimpleParameter: SynchronizedParameter
    {
        public SynchronizedSimpleParameter(string name) : base(name)
        {
            
        }

        public string Value { get; set; }
    }
}
