/*
 * DeviceInfo variant that builds the model number from Type and ExtendedModel, reformats the full
 * software version, and localizes a serial stored as the literal text Not available.
 */
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.DevicesList.Utilities
{
    public class IEC103DeviceInfo : DeviceInfo
    {
        public IEC103DeviceInfo(DataDevice dataDeviceIn)
            : base(dataDeviceIn)
        {
        }

        public override string GetModelNumber()
        {
            string result = string.Empty;

            // Without ExtendedModel the result is empty. Example: Type AB with ExtendedModel 12
            // gives AB-12.
            if (!string.IsNullOrEmpty(this.dataDevice.ExtendedModel))
            {
                result = string.Format("{0}-{1}", this.dataDevice.Type, this.dataDevice.ExtendedModel);
            }
            return result;
        }

        public override string GetSoftwareReference()
        {
            string result = string.Empty;             
            
            if (!string.IsNullOrEmpty(this.dataDevice.FullSoftwareVersion))
            {
                result = this.dataDevice.FullSoftwareVersion;
                // A version with no hyphen gets a dot inserted before its last two characters,
                // e.g. 1234 becomes 12.34; a hyphenated version is returned as is.
                if (!result.Contains("-"))
                {
                    result = result.Insert(result.Length - 2, ".");
                }
            }
            else
            {
                // With no full version the Model field is used instead.
                result = this.dataDevice.Model;
            }
            return result;
        }

        public override string GetFNumber()
        {
            string result = string.Empty;

            //Information is not available in some cases
            if (!string.IsNullOrEmpty(this.dataDevice.Serial) && this.dataDevice.Serial == "Not available")
            {
                result = LanguageResources.GetString("InformationNotAvailable");
            }
            else
            {
                result = base.GetFNumber();
            }
            return result;
        }
    }
}
