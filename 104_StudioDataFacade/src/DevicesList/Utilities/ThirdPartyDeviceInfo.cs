/*
 * DeviceInfo variant that reports the fixed, unlocalized text N/A for software reference and F
 * number; other fields follow the base rules.
 */
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.DevicesList.Utilities
{
    public class ThirdPartyDeviceInfo: DeviceInfo
    {
        public ThirdPartyDeviceInfo(DataDevice dataDeviceIn)
            : base(dataDeviceIn)
        {
        }

        public override string GetSoftwareReference()
        {
            return "N/A";
        }

        public override string GetFNumber()
        {
            return "N/A";
        }
    }
}
