/*
 * Data source that hands its content over as a list of strings through GetSrcData.
 */
using System.Collections.Generic;

namespace Studio.Data.Facade.DevicesList.Source.Text
{
    public abstract class AbstractText : AbstractProvider
    {
        public abstract List<string> GetSrcData();
    }
}
