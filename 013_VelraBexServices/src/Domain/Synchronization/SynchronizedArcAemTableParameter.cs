/*
 * ArcAEM table parameter to synchronize, pairing a map configuration parameter and field index
 * with indexed values; the value list starts empty.
 */
using System.Collections.Generic;
using DataModel.G5;
using DataModel.G5.ArcAEM;

namespace VelraBex.Services.Domain.Synchronization
{
    public class SynchronizedArcAemTableParameter: SynchronizedParameter
    {
        public SynchronizedArcAemTableParameter(string name) : base(name)
        {
            Values = new List<SynchronizedParameterValue>();
        }
     
        public Parameter MapConfigParameter { get; set; }
        public ArcAEMConfiFieldIndex FieldIndex { get; set; }

        public IList<SynchronizedParameterValue> Values { get; set; }
    }
}
