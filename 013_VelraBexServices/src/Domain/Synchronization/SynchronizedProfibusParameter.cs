/*
 * Profibus parameter to synchronize as a list of entries, each placed by its own offset and
 * length; the list starts empty.
 */
using System.Collections.Generic;
using DataModel.G5;

namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedProfibusParameter: SynchronizedParameter
    {
        public SynchronizedProfibusParameter(string name) : base(name)
        {
            EntryParameters = new List<SynchronizedProfibusEntryParameter>();
        }
        
        public IList<SynchronizedProfibusEntryParameter> EntryParameters { get; set; }
    }
}
