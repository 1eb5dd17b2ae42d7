/*
 * DeviceInfo subclass with no overrides, so every field follows the base rules.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.DevicesList.Utilities
{
    public class CourierDeviceInfo : DeviceInfo
    {
        public CourierDeviceInfo(DataDevice dataDeviceIn) : base(dataDeviceIn)
        {
        }
    }
}
