/*
 * Text source for one device, filled once in the constructor with six fields read from a
 * DeviceInfo.
 */
using Studio.Data.Facade.DevicesList.Utilities;

namespace Studio.Data.Facade.DevicesList.Source.Text
{
    using DeviceInfo = Studio.Data.Facade.DevicesList.Utilities.DeviceInfo;

    internal class DeviceInfoText : SimpleText
    {
        private DeviceInfo deviceInfo;

        public DeviceInfoText(DeviceInfo deviceInfoIn)
        {
            deviceInfo = deviceInfoIn;
            PrepareDeviceInfo();
        }

        /// <summary>
        /// Runs from the constructor, so an override executes before any derived constructor body;
        /// the add order (name, path, type, model, software reference, F number) is the order
        /// consumers receive.
        /// </summary>
        protected virtual void PrepareDeviceInfo()
        {
            SrcData.Add(deviceInfo.GetDeviceName());
            SrcData.Add(deviceInfo.GetDevicePath());
            SrcData.Add(deviceInfo.GetDeviceType());
            SrcData.Add(deviceInfo.GetModelNumber());
            SrcData.Add(deviceInfo.GetSoftwareReference());
            SrcData.Add(deviceInfo.GetFNumber());
        }
    }
}
