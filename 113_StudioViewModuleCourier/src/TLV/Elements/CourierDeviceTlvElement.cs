/*
 * Device TLV element built from any device proxy, with nothing added to the base element.
 */
using Studio.Data.Library.Device;
using Studio.View.Module.General.TLV.Elements.Device;

namespace Studio.View.Module.Courier.TLV.Elements
{
    public class CourierDeviceTLVElement : DeviceTLVElement
    {
        public CourierDeviceTLVElement(IDeviceProxy el) : base(el)
        {
        }
    }
}
