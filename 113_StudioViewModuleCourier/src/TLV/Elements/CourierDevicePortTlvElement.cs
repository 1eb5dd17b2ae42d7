/*
 * Courier device-port TLV element that takes a Courier port proxy and adds nothing to the base
 * element.
 */
using Studio.Data.Driver.Courier;
using Studio.View.Module.General.TLV.Elements.DevicePort;

namespace Studio.View.Module.Courier.TLV.Elements
{
    public class CourierDevicePortTLVElement : DevicePortTLVElement
    {
        public CourierDevicePortTLVElement(CourierDevicePortProxy el) : base(el)
        {
        }
    }
}
