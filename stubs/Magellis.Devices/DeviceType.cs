// Stand-in for Magellis.Devices (outside E-Pro device library, not served by any registry):
// only the device type the Studio code compares with. The numbers are those DataDevice.DeviceType
// holds for these devices (Studio.Data.Model.DeviceTypeEnum).
namespace Magellis.Devices
{
    public enum DeviceType
    {
        P3 = 13
    }
}
