namespace ZenleZa.Transfer.Common
{
    /// <summary>
    /// Key of the image shown for a device, made from the device type (ConnectionErrors reads it
    /// from DataDevice.Type).
    /// </summary>
    public class DeviceImageKey
    {
        private readonly string deviceType;

        private DeviceImageKey(string deviceType)
        {
            this.deviceType = deviceType;
        }

        public static implicit operator DeviceImageKey(string deviceType)
        {
            return new DeviceImageKey(deviceType);
        }
    }
}
