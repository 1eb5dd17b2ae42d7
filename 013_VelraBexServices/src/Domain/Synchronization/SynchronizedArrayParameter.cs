/*
 * Array parameter to synchronize as indexed values, each carrying its position; the list starts
 * empty.
 */
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedArrayParameter: SynchronizedParameter
    {
        public SynchronizedArrayParameter(string name) : base(name)
        {
            this.Values = new List<SynchronizedParameterValue>();
        }

        public IList<SynchronizedParameterValue> Values { get; set; }
    }
}
