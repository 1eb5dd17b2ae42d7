/*
 * Table parameter to synchronize as indexed values; the list starts empty.
 */
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedTableParameter: SynchronizedParameter
    {
        public SynchronizedTableParameter(string name) : base(name)
        {
            Values = new List<SynchronizedParameterValue>();
        }

        public IList<SynchronizedParameterValue> Values { get; set; }
    }
}
