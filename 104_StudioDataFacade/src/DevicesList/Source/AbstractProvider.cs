/*
 * Empty base for data sources; the protected constructor lets only derived classes create
 * instances.
 */
namespace Studio.Data.Facade.DevicesList.Source
{
    public abstract class AbstractProvider
    {
        protected AbstractProvider()
        {
        }
    }
}
