/*
 * Base for builders whose Build method returns the root ExComponent of a serializable tree.
 */
using Studio.Data.Facade.DevicesList.Data;

namespace Studio.Data.Facade.DevicesList.Builders
{
    public abstract class AbstractExBuilder
    {
        public abstract ExComponent Build();
    }
}
