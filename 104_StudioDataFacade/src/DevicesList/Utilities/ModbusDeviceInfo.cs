/*
 * DeviceInfo variant that prefers ExtendedModel over the presented model for the model number and
 * derives the device type from the DeviceType value.
 */
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.DevicesList.Utilities
{
    public class ModbusDeviceInfo : DeviceInfo
    {
        public ModbusDeviceInfo(DataDevice dataDeviceIn) : base(dataDeviceIn)
        {
        }

        public override string GetModelNumber()
        {
            string result = string.Empty;
            // The presented version was shown othe list
            if (string.IsNullOrEmpty(dataDevice.ExtendedModel))
            {
                result = dataDevice.PresentedModel;
            }
            else
            {
                result = dataDevice.ExtendedModel;
            }
            return result;
        }

        public override string GetDeviceType()
        {
            string result = string.Empty;
            // Generic takes the presented model up to its first space, e.g. ABC 12 gives ABC; Ana3
            // uses Type; every other value takes the first four characters of the presented model.
            switch (dataDevice.DeviceType)
            {
                case DataDevice.DeviceTypeInt.Generic:
                    result = dataDevice.PresentedModel.Substring(0, dataDevice.PresentedModel.IndexOf(' '));
                    break;
                case DataDevice.DeviceTypeInt.Ana3:
                    result = dataDevice.Type;
                    break;
                default:
                    result = dataDevice.PresentedModel.Substring(0, 4);
                    break;
            }
            return result;
        }
    }
}
