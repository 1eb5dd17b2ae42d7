/*
 * DeviceInfo variant whose model number, software reference and F number all return the localized
 * NotSupported text, while name, path and type follow the base rules.
 */
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.DevicesList.Utilities
{
    public class IEC103S30DeviceInfo : DeviceInfo
    {
        public IEC103S30DeviceInfo(DataDevice dataDeviceIn)
            : base(dataDeviceIn)
        {
        }

        public override string GetSoftwareReference()
        {
            return LanguageResources.GetString("NotSupported");
        }

        public override string GetFNumber()
        {
            return LanguageResources.GetString("NotSupported");
        }

        public override string GetModelNumber()
        {
            return LanguageResources.GetString("NotSupported");
        }
    }
}
