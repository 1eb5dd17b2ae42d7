/*
 * Synchronized parameter holding a plain string array, which stays null until assigned.
 */
using VelraBex.Infrastructure.Domain;

namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedIec103DataConfigParameter : SynchronizedParameter
    {
        public SynchronizedIec103DataConfigParameter(string name) : base(name)
        {
            
        }
        public string[] Values { get; set; }

    }
}
