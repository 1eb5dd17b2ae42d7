/*
 * Device list element for non-Melrovex devices; it passes the proxy to DeviceTLVElement and adds
 * no behaviour of its own.
 */
using Studio.Data.Library.Device;
using Studio.View.Module.General.TLV.Elements.Device;
using Studio.View.Library.Classes;
using Studio.View.Module.General.TLV;

namespace Studio.View.Module.NonMelrovex.TLV.Elements
{
    public class NonMelrovexDeviceTLVElement : DeviceTLVElement
    {
        public NonMelrovexDeviceTLVElement(IDeviceProxy el) : base(el)
        {

        }
    }
}
